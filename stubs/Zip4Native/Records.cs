// Stand-in for the record layouts that the native ZIP+4 address-matching library exchanges with its callers
// (request, inquiry, result items, response flags, state and info records): called members only.
namespace AddressVerification
{
    using System.Collections.Generic;

    public class AddressRequest
    {
        public AddressRequestLines Address { get; } = new AddressRequestLines();
        public char FirmSearch { get; set; }
        public char AddressStandardization { get; set; }
        public char CityAbbreviation { get; set; }
        public char AliasMatching { get; set; }
        public char ExtendedMatching { get; set; }
        public char DeliveryPointCode { get; set; }
        public char CarrierRoute { get; set; }
    }

    public class AddressRequestLines
    {
        public string DeliveryLine { get; set; }
        public string StandardizedLine { get; set; }
        public string InputLine { get; set; }
        public string UrbanizationName { get; set; }
        public string OriginalLine { get; set; }
        public string ParsedLine { get; set; }
        public string SecondaryLine { get; set; }
        public string ThirdLine { get; set; }
        public string FirmName { get; set; }
        public string PrimaryLine { get; set; }
        public string StreetLine { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string ZipCode { get; set; }
    }

    /// <summary>
    /// The open state: message, diagnostics, error code, file code and file name.
    /// </summary>
    public class CityStateResult
    {
        public string AmsDataFileVersion { get; set; }
        public string CdbDataFileVersion { get; set; }
        public int LacsLinkDataFileVersion { get; set; }
        public int SuiteLinkDataFileVersion { get; set; }
        public string SystemLibraryFileVersion { get; set; }
    }

    public class Zip4Info
    {
    }

    /// <summary>
    /// One address inquiry: the input lines, and the library's answer filled in place.
    /// </summary>
    public class RawAddressInquiry
    {
        private readonly List<AddressResultItem> _page = new List<AddressResultItem>();

        public RawAddressInquiry(string street, string city, string zipCode, string state, string secondary, string firm)
        {
            szAddressLine = street;
            szCityName = city;
            szZipCode = zipCode;
            szState = state;
            szAddressLine2 = secondary;
            szFirmName = firm;
        }

        public int AssignmentRetCode { get; set; }
        public int ResponseCount { get; set; }
        public int nCarrierRouteRateSortIndicator { get; set; }
        public int nLookupStatus { get; set; }
        public int nReturnStatus { get; set; }
        public AddressResponseFlags szReturnCode { get; set; }
        public string szAbbrCity { get; set; }
        public string szAddressLine { get; set; }
        public string szAddressLine2 { get; set; }
        public string szAddressKey { get; set; }
        public string szCarrierRoute { get; set; }
        public string szCityName { get; set; }
        public string szCounty { get; set; }
        public string szDeliveryPoint { get; set; }
        public string szFirmName { get; set; }
        public string szFirstPostDirection { get; set; }
        public string szFirstPreDirection { get; set; }
        public string szFirstSuffix { get; set; }
        public string szMainOutputCity { get; set; }
        public string szMainOutputState { get; set; }
        public string szMatchedPrimaryNumber { get; set; }
        public string szMatchedSecondaryNumber { get; set; }
        public string szPrimaryName { get; set; }
        public string szPrimaryNumber { get; set; }
        public string szRuralRouteBoxNumber { get; set; }
        public string szSecondaryNumber { get; set; }
        public string szSecondaryUnitDesignator { get; set; }
        public string szSecondPostDirection { get; set; }
        public string szSecondPreDirection { get; set; }
        public string szSecondSuffix { get; set; }
        public string szStdOutputCityStateZip { get; set; }
        public string szStdPrUrbanizationName { get; set; }
        public string szState { get; set; }
        public string szZipCode { get; set; }
        public string szZip4 { get; set; }

        /// <summary>
        /// Gets an item of the current page of results.
        /// </summary>
        public AddressResultItem GetItem(int index)
        {
            return _page[index];
        }
    }

    public class AddressResultItem
    {
        public char ActionCode { get; set; }
        public string AddOnHigh { get; set; }
        public string AddOnLow { get; set; }
        public char BaseAlternateCode { get; set; }
        public string CarrierRoute { get; set; }
        public string CongressionalDistrict { get; set; }
        public char CopyrightDetailCode { get; set; }
        public string CountyNumber { get; set; }
        public string FinanceCode { get; set; }
        public string FirmOrBuildingName { get; set; }
        public char LACSConvertedStatus { get; set; }
        public string LastLine { get; set; }
        public string PostDirection { get; set; }
        public string PreDirection { get; set; }
        public char PrimaryEvenOddCode { get; set; }
        public string PrimaryHighRange { get; set; }
        public string PrimaryLowRange { get; set; }
        public char RecordType { get; set; }
        public char SecondaryEvenOddCode { get; set; }
        public string SecondaryHighRange { get; set; }
        public string SecondaryLowRange { get; set; }
        public string SecondaryUnit { get; set; }
        public string StreetName { get; set; }
        public string Suffix { get; set; }
        public string UpdateKeyNumber { get; set; }
        public string Urbanization { get; set; }
        public string ZipCode { get; set; }
    }

    /// <summary>
    /// The response flag characters, one per position.
    /// </summary>
    public struct AddressResponseFlags
    {
        public char FirstCharacter { get; set; }
        public char SecondCharacter { get; set; }
        public char ThirdCharacter { get; set; }
        public char FourthCharacter { get; set; }
        public char FifthCharacter { get; set; }
        public char SixthCharacter { get; set; }
        public char SeventhCharacter { get; set; }
        public char EighthCharacter { get; set; }
        public char NinthCharacter { get; set; }
        public char TenthCharacter { get; set; }
        public char EleventhCharacter { get; set; }
        public char TwelfthCharacter { get; set; }
        public char ThirteenthCharacter { get; set; }
        public char FourteenthCharacter { get; set; }
        public char FifteenthCharacter { get; set; }
        public char SixteenthCharacter { get; set; }
        public char SeventeenthCharacter { get; set; }
        public char EighteenthCharacter { get; set; }
        public char NineteenthCharacter { get; set; }
        public char TwentiethCharacter { get; set; }
        public char TwentyFirstCharacter { get; set; }
        public char TwentySecondCharacter { get; set; }
        public char TwentyThirdCharacter { get; set; }
        public char TwentyFourCharacter { get; set; }
        public char TwentyFifthCharacter { get; set; }
        public char TwentySixthCharacter { get; set; }
    }
}

namespace GarbeNix.Common.AddressVerification.Zip4Wrapper
{
    /// <summary>
    /// The standardized address line of an inquiry.
    /// </summary>
    public class TAbbrSt
    {
        public string szAddress { get; set; }
    }
}
