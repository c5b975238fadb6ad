/*
 * Turns a set of twenty-six character flags from an address lookup into named booleans, and then
 * into a readable message. FromResponseFlags fills each property from one character of an
 * AddressResponseFlags value. ToErrorMessage reads those properties back and joins a fixed
 * sentence for each one that is set. The properties also have public setters, so a caller can
 * build or change a footer by hand before asking for the message.
 */
using System.Text;
using AddressVerification;
using GarbeNix.Common.AddressVerification.Zip4Wrapper;

namespace GarbeNix.Common.AddressVerification
{
    /// <summary>
    /// Setting a property has no side effects, and nothing links one flag to another, so any
    /// combination of flags can be true at once.
    /// </summary>
    public class VerificationFooter
    {
        /// <summary>
        /// The properties are listed alphabetically. Their positions in the response flags are
        /// fixed in FromResponseFlags, from ZipCodeCorrected at the first to ZipMoveMatch at the
        /// twenty-sixth.
        /// </summary>
        public bool AddressComponentChanged { get; set; }
        public bool AddressNotFound { get; set; }
        public bool AddressStandardized { get; set; }
        public bool AllOrPartFirmLineUsedForAddressLine { get; set; }
        public bool BetterAddressExists { get; set; }
        public bool CityStateCorrected { get; set; }
        public bool IncorrectSecondaryNumber { get; set; }
        public bool InsufficientIncorrectData { get; set; }
        public bool InvalidCityStateZip { get; set; }
        public bool MilitaryMatch { get; set; }
        public bool MissingSecondaryNumber { get; set; }
        public bool MultipleResponseCanBeBrokenUsingTheLowestZip4 { get; set; }
        public bool MultipleResponseDueToMagnetStreetSyndrome { get; set; }
        public bool NoMatchDueToEws { get; set; }
        public bool NonPoBoxDualAddress { get; set; }
        public bool NoZip4Assigned { get; set; }
        public bool PoBoxDualAddress { get; set; }
        public bool SmallTownDefault { get; set; }
        public bool StreetNameChanged { get; set; }
        public bool UniqueZipCodeDefault { get; set; }
        public bool UniqueZipCodeMatch { get; set; }
        public bool UnofficialPostOfficeName { get; set; }
        public bool UnverifiableCityState { get; set; }
        public bool ZipCodeAssignedWithMultipleResponse { get; set; }
        public bool ZipCodeCorrected { get; set; }
        public bool ZipMoveMatch { get; set; }

        /// <summary>
        /// A property becomes true only when its position holds the matching capital letter, A at
        /// the first through Z at the twenty-sixth. Any other character, including the lowercase
        /// letter or a blank, leaves it false. For example, 'C' at the third position sets
        /// InvalidCityStateZip, while 'C' at any other position sets nothing.
        /// </summary>
        internal static VerificationFooter FromResponseFlags(AddressResponseFlags returnCode)
        {
            // Each flag reads the character at its own position, from the first to the
            // twenty-sixth.
            return new VerificationFooter
            {
                ZipCodeCorrected = returnCode.FirstCharacter == 'A',
                CityStateCorrected = returnCode.SecondCharacter == 'B',
                InvalidCityStateZip = returnCode.ThirdCharacter == 'C',
                NoZip4Assigned = returnCode.FourthCharacter == 'D',
                ZipCodeAssignedWithMultipleResponse = returnCode.FifthCharacter == 'E',
                AddressNotFound = returnCode.SixthCharacter == 'F',
                AllOrPartFirmLineUsedForAddressLine = returnCode.SeventhCharacter == 'G',
                MissingSecondaryNumber = returnCode.EighthCharacter == 'H',
                InsufficientIncorrectData = returnCode.NinthCharacter == 'I',
                PoBoxDualAddress = returnCode.TenthCharacter == 'J',
                NonPoBoxDualAddress = returnCode.EleventhCharacter == 'K',
                AddressComponentChanged = returnCode.TwelfthCharacter == 'L',
                StreetNameChanged = returnCode.ThirteenthCharacter == 'M',
                AddressStandardized = returnCode.FourteenthCharacter == 'N',
                MultipleResponseCanBeBrokenUsingTheLowestZip4 = returnCode.FifteenthCharacter == 'O',
                BetterAddressExists = returnCode.SixteenthCharacter == 'P',
                UniqueZipCodeMatch = returnCode.SeventeenthCharacter == 'Q',
                NoMatchDueToEws = returnCode.EighteenthCharacter == 'R',
                IncorrectSecondaryNumber = returnCode.NineteenthCharacter == 'S',
                MultipleResponseDueToMagnetStreetSyndrome = returnCode.TwentiethCharacter == 'T',
                UnofficialPostOfficeName = returnCode.TwentyFirstCharacter == 'U',
                UnverifiableCityState = returnCode.TwentySecondCharacter == 'V',
                SmallTownDefault = returnCode.TwentyThirdCharacter == 'W',
                UniqueZipCodeDefault = returnCode.TwentyFourCharacter == 'X',
                MilitaryMatch = returnCode.TwentyFifthCharacter == 'Y',
                ZipMoveMatch = returnCode.TwentySixthCharacter == 'Z'
            };
        }

        /// <summary>
        /// Appends one sentence for each true flag, in the alphabetical order of the checks below
        /// rather than in flag-position order. If no flag is set, the result is an empty string.
        /// For example, AddressNotFound and MilitaryMatch set to true give "Address not found.
        /// Military match. " with a trailing space.
        /// </summary>
        public string ToErrorMessage()
        {
            // 100 is only the starting capacity, and the builder grows as more sentences are
            // appended.
            StringBuilder sb = new StringBuilder(100);
            // Each text is passed to AppendFormat as a format string with no arguments. A new text
            // must therefore not contain unescaped braces, or the call throws FormatException.
            if (AddressComponentChanged)
                sb.AppendFormat("Address component changed. ");
            if (AddressNotFound)
                sb.AppendFormat("Address not found. ");
            if (AddressStandardized)
                sb.AppendFormat("Address standardized. ");
            if (AllOrPartFirmLineUsedForAddressLine)
                sb.AppendFormat("All or part firm line used for address line. ");
            if (BetterAddressExists)
                sb.AppendFormat("Better address exist. ");
            if (CityStateCorrected)
                sb.AppendFormat("City state corrected. ");
            if (IncorrectSecondaryNumber)
                sb.AppendFormat("Incorrect secondary number. ");
            if (InsufficientIncorrectData)
                sb.AppendFormat("Insufficient incorrect data. ");
            if (InvalidCityStateZip)
                sb.AppendFormat("Invalid city, state or zip. ");
            if (MilitaryMatch)
                sb.AppendFormat("Military match. ");
            if (MissingSecondaryNumber)
                sb.AppendFormat("Missing secondary number. ");
            if (MultipleResponseCanBeBrokenUsingTheLowestZip4)
                sb.AppendFormat("Multiple response can be broken using the lowest Zip4. ");
            if (MultipleResponseDueToMagnetStreetSyndrome)
                sb.AppendFormat("Multiple response due to magnet street syndrome. ");
            if (NoMatchDueToEws)
                sb.AppendFormat("No match due to EWS. ");
            if (NoZip4Assigned)
                sb.AppendFormat("No zip4 assigned. ");
            if (NonPoBoxDualAddress)
                sb.AppendFormat("Non po box dual address. ");
            if (PoBoxDualAddress)
                sb.AppendFormat("PO Box dual address. ");
            if (SmallTownDefault)
                sb.AppendFormat("Small town default. ");
            if (StreetNameChanged)
                sb.AppendFormat("Street name changed. ");
            if (UniqueZipCodeDefault)
                sb.AppendFormat("Unique zip code default. ");
            if (UniqueZipCodeMatch)
                sb.AppendFormat("Unique zip code match. ");
            if (UnofficialPostOfficeName)
                sb.AppendFormat("Unofficial post office name. ");
            if (UnverifiableCityState)
                sb.AppendFormat("Unverifiable city or state");
            if(ZipCodeAssignedWithMultipleResponse)
                sb.AppendFormat("Zip code assigned with multiple response. ");
            // The joined text is returned unchanged, and no trailing space is trimmed.
            return sb.ToString();
        }
    }
}
