/*
 * Defines the column metadata and fixed strings for an address verification transform in an SSIS
 * data flow. VerificationOutputColumn describes one output column: the address input it comes
 * from, whether it replaces that column, adds a new one or is left out, and its SSIS type
 * settings. Every one of its setters raises PropertyChanged. Static classes hold display text,
 * design-time property names, output positions and column-name strings. The two enums choose what
 * happens to unverified rows and to each output column.
 */
using System.ComponentModel;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms.AddressVerification
{
    using System;

    /// <summary>
    /// Describes one output column. AddressColumnName links it to an address input, and Behavior
    /// decides how it relates to that input.
    /// </summary>
    [Serializable]
    public class VerificationOutputColumn : GarbeNix.TaskFactory.Models.IOutputColumn, System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>
        /// Backing fields for the properties below; the only writes to them in this class happen in
        /// the setters, so each change passes through OnPropertyChanged.
        /// </summary>
        private string addressColumnName;
        private ColumnBehavior behavior;
        private int codePage;
        private DataType dataType;
        private int id;
        private int length;
        private int lineageId;
        private string name;
        private int precision;
        private int scale;
       
        /// <summary>
        /// Leaves every field at its default: null strings and zero numbers. Behavior therefore
        /// starts as ReplaceColumn, the member whose value is 0.
        /// </summary>
        public VerificationOutputColumn()
        {
            
        }
        /// <summary>
        /// Parameter order differs from property order: the output name comes third and the data
        /// type fourth, ahead of length, precision, scale, code page and id. LineageId is not among
        /// them and stays 0 until assigned. Each assignment goes through a property and so calls
        /// OnPropertyChanged. No handler can be attached yet, so nothing is raised, but an override
        /// in a derived class still runs once per assignment.
        /// </summary>
        public VerificationOutputColumn(string addressColumnName,ColumnBehavior behavior ,string outputColumnName, DataType columnDataType,
                                   int length, int precision, int scale, int codePage, int columnId)
        {
            AddressColumnName = addressColumnName;
            Behavior = behavior;
            Name = outputColumnName;
            CodePage = codePage;
            Precision = precision;
            Scale = scale;
            DataType = columnDataType;
            Length = length;
            Id = columnId;
            
        }
        
        public string AddressColumnName
        {
            get { return addressColumnName; }
            // Every setter raises PropertyChanged on each assignment, even when the new value
            // equals the old one.
            set
            {
                addressColumnName = value;
                OnPropertyChanged("AddressColumnName");
            }
        }

        public ColumnBehavior Behavior
        {
            get { return behavior; }
            set
            {
                behavior = value;
                OnPropertyChanged("Behavior");
            }
        }

        public int CodePage
        {
            get { return codePage; }
            set
            {
                codePage = value;
                OnPropertyChanged("CodePage");
            }
        }

        public DataType DataType
        {
            get { return dataType; }
            set
            {
                dataType = value;
                OnPropertyChanged("DataType");
            }
        }

        public int Id
        {
            get { return id; }
            set
            {
                id = value;
                OnPropertyChanged("Id");
            }
        }

        public int Length
        {
            get { return length; }
            set
            {
                length = value;
                OnPropertyChanged("Length");
            }
        }

        /// <summary>
        /// Neither constructor sets LineageId, so it holds 0 until a caller assigns it after
        /// construction.
        /// </summary>
        public int LineageId
        {
            get { return lineageId; }
            set
            {
                lineageId = value;
                OnPropertyChanged("LineageId");
            }
        }

        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                OnPropertyChanged("Name");
            }
        }

        public int Precision
        {
            get { return precision; }
            set
            {
                precision = value;
                OnPropertyChanged("Precision");
            }
        }

        public int Scale
        {
            get { return scale; }
            set
            {
                scale = value;
                OnPropertyChanged("Scale");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// The name passed in is a literal string matching the property, so renaming a property
        /// also means changing the string in its setter, or listeners will see the old name.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the delegate into a local first means that a handler removed on another
            // thread between the null check and the call cannot cause a null reference on
            // invocation.
            PropertyChangedEventHandler changed = PropertyChanged;

            // With no subscribers the method returns at once and no event args object is
            // allocated.
            if (changed == null)
                return;

            changed(this, new PropertyChangedEventArgs(propertyName));
        }
    }
    /// <summary>
    /// Fixed strings and numbers for the transform's display text, design-time property names,
    /// output order and UI type.
    /// </summary>
    public static class Constants
    {
        // A UI constants to hold the address data display name and description
        public const string ColumnBehavior = "ColumnBehavior";
        /// <summary>
        /// The string const ColumnBehavior above shares its name with the ColumnBehavior enum.
        /// Inside this class the simple name refers to the string, so code here must qualify the
        /// enum to reach it.
        /// </summary>
        public const string AddressDataColumn = "AddressDataColumn";
        public const string UnverifiableAddressBehavior = "Unverifiable Address Behavior";


        public const string DisplayName = "TF Address Verification Transform";
        public const string Description = "Verifies address using the USPS Address match system";

        // Icon resource file info. This is the name space and the file name of the resource.
        public const string IconFile = "GarbeNix.TaskFactory.AddressVerification.Resources.AddressVerification.ico";

       // Name of properties, they will be used in designtime to set/retrieve properties. The values of the constants correspond to property names.        
        public const string FirmNameSourceColumn = "Firm Name Source Column";
        /// <summary>
        /// These property names contain spaces, so any lookup by name must match the text exactly,
        /// spaces included.
        /// </summary>
        public const string Address1SourceColumn = "Address1 Source Column";
        public const string Address2SourceColumn = "Address2 Source Column";
        public const string CitySourceColumn = "City Source Column";
        public const string StateSourceColumn = "State Source Column";
        public const string ZipSourceColumn = "Zip Source Column";
        


        /// <summary>
        /// Positions of the four outputs: 0 verified, 1 unverified, 2 error, 3 multiple address.
        /// Code that fetches an output by one of these numbers gets the right one only if the
        /// outputs exist in this order.
        /// </summary>
        public const int VerifiedOutputIndex = 0;
        public const int UnverifiedOutputIndex = 1;
        public const int ErrorOutputIndex = 2;
        public const int MultipleAddressOutputIndex = 3;

        /// <summary>
        /// An assembly-qualified type name. The type name, assembly name, version, culture and
        /// public key token must all match the deployed UI assembly, or the type cannot be
        /// resolved.
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.AddressVerificationTransformUI, GarbeNix.TaskFactory.AddressVerification130.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=32c100312cbb7208";
    }

    /// <summary>
    /// Several values here, such as ZipCode and CarrierRoute, are also used in OutputColumnNames. A
    /// column name alone therefore does not say which output the column belongs to.
    /// </summary>
    public static class MultipleAddressOutputColumnNames
    {
        // The following are other address that match, but were not verfified as the selected address for the row.
        public const string ActionCode = "ActionCode";
        public const string AddOnHigh = "AddOnHigh";
        public const string AddOnLow = "AddOnLow";

        public const string BaseAlternateCode = "BaseAlternateCode";
        public const string CarrierRoute = "CarrierRoute";
        public const string CongressionalDistrict = "CongressionalDistrict";
        public const string CopyrightDetailCode = "CopyrightDetailCode";
        public const string CountyNumber = "CountyNumber";

        public const string FinanceCode = "FinanceCode";
        public const string FirmOrBuildingName = "FirmOrBuildingName";

        public const string LACSConvertedStatus = "LACSConvertedStatus";
        public const string LastLine = "LastLine";
        public const string PostDirection = "PostDirection";
        public const string PreDirection = "PreDirection";
        public const string PrimaryEvenOddCode = "PrimaryEvenOddCode";
        public const string PrimaryHighRange = "PrimaryHighRange";
        public const string PrimaryLowRange = "PrimaryLowRange";
        public const string RecordType = "RecordType";
        public const string SecondaryEvenOddCode = "SecondaryEvenOddCode";
        public const string SecondaryHighRange = "SecondaryHighRange";

        public const string SecondaryLowRange = "SecondaryLowRange";
        public const string SecondaryUnit = "SecondaryUnit";
        public const string StreetName = "StreetName";
        public const string Suffix = "Suffix";
        public const string UpdateKeyNumber = "UpdateKeyNumber";
        public const string Urbanization = "Urbanization";
        public const string ZipCode = "ZipCode";
    }

    /// <summary>
    /// The members take the implicit values 0, 1 and 2 in declaration order. Code compares these
    /// values, while the Description text is only what a display reading the attribute shows.
    /// </summary>
    public enum UnverifiedAddressBehavior
    {
        [Description("Ignore unverified (unverified addresses will be skipped)")]
        IgnoreFailure,
        [Description("Redirect unverified to unverified output")]
        RedirectUnverifiedToUnverifiedOutput,
        /// <summary>
        /// Unlike IgnoreFailure, which skips the row, this choice stops processing at the first
        /// unverified address instead of letting later rows run.
        /// </summary>
        [Description("Fail upon first unverified address found")]
        FailComponent
    }

    /// <summary>
    /// ReplaceColumn and AddNewColumn are pinned to 0 and 1, and DoNotOutput follows as 2. Any
    /// value stored as a number would map to a different member if a new one were inserted before
    /// DoNotOutput.
    /// </summary>
    public enum ColumnBehavior
    {
        [Description("Replace Column")]
        ReplaceColumn = 0,

        [Description("Add New Column")]
        AddNewColumn = 1,

        [Description("Do Not Output Column")]
        DoNotOutput
    }

    /// <summary>
    /// Four of these names (FirmName, City, State and ZipCode) use the same strings as
    /// InputColumnNames. The address lines differ: AddressLine1 and AddressLine2 here against
    /// Address1 and Address2 there. Code that maps inputs to outputs must therefore treat the
    /// address lines separately.
    /// </summary>
    public static class OutputColumnNames
    {
        public const string AddressLine1 = "AddressLine1";
        public const string AddressLine2 = "AddressLine2";
        public const string FirmName = "FirmName";
        public const string City = "City";
        public const string State = "State";
        public const string ZipCode = "ZipCode";
        /// <summary>
        /// Has no matching input column; ZipCode is the only ZIP value read from the input side.
        /// </summary>
        public const string ZipCode4 = "ZipCode4";
        public const string AbbreviatedCity = "AbbreviatedCity";
        public const string CarrierRoute = "CarrierRoute";
        public const string CarrierRouteRateSortIndicator = "CarrierRouteRateSortIndicator";
        public const string CountyCode = "CountyCode";
        public const string DeliveryPoint = "DeliveryPoint";
        public const string FirstPostDirection = "FirstPostDirection";
        public const string FirstPreDirection = "FirstPreDirection";
        public const string FirstSuffix = "FirstSuffix";
        public const string MainPostOfficeOutputCity = "MainPostOfficeOutputCity";
        public const string MainPostOfficeOutputState = "MainPostOfficeOutputState";
        public const string MatchedPrimaryNumber = "MatchedPrimaryNumber";
        public const string MatchedSecondaryNumber = "MatchedSecondaryNumber";
        public const string PrimaryName = "PrimaryName";
        public const string PrimaryNumber = "PrimaryNumber";
        public const string RuralRouteNumber = "RuralRouteNumber";
        public const string SecondaryNumber = "SecondaryNumber";
        public const string SecondaryNumberUnit = "SecondaryNumberUnit";
        public const string SecondPostDirection = "SecondPostDirection";
        public const string SecondPreDirection = "SecondPreDirection";
        public const string SecondSuffix = "SecondSuffix";
        public const string StandardizedPrUrbanizationName = "StandardizedPrUrbanizationName";
        public const string StreetNameChanged = "StreetNameChanged";
        public const string UnofficialPostOfficeName = "UnofficialPostOfficeName";
        public const string AddressComponentChanged = "AddressComponentChanged";
        public const string AddressKey = "AddressKey";
        public const string AddressNotFound = "AddressNotFound";
        public const string AddressStandardized = "AddressStandardized";
        public const string AllOrPartFirmLineUsedForAddressLine = "AllOrPartFirmLineUsedForAddressLine";
        public const string BetterAddressExists = "BetterAddressExists";
        public const string CityStateCorrected = "CityStateCorrected";
        public const string IncorrectSecondaryNumber = "IncorrectSecondaryNumber";
        public const string InsufficientIncorrectData = "InsufficientIncorrectData";
        public const string InvalidCityStateZip = "InvalidCityStateZip";
        public const string MilitaryMatch = "MilitaryMatch";
        public const string MissingSecondaryNumber = "MissingSecondaryNumber";
        public const string MultipleResponseCanBeBrokenUsingTheLowestZip4 = "MultipleResponseCanBeBrokenUsingTheLowestZip4";
        public const string MultipleResponseDueToMagnetStreetSyndrome = "MultipleResponseDueToMagnetStreetSyndrome";
        public const string NoMatchDueToEws = "NoMatchDueToEws";
        public const string NonPoBoxDualAddress = "NonPoBoxDualAddress";
        public const string NoZip4Assigned = "NoZip4Assigned";
        public const string PoBoxDualAddress = "PoBoxDualAddress";
        public const string SmallTownDefault = "SmallTownDefault";
        public const string StandardizedOutputCityStateZip = "StandardizedOutputCityStateZip";
        public const string UniqueZipCodeDefault = "UniqueZipCodeDefault";
        public const string UniqueZipCodeMatch = "UniqueZipCodeMatch";
        public const string UnverifiableCityState = "UnverifiableCityState";
        public const string ZipCodeAssignedWithMultipleResponse = "ZipCodeAssignedWithMultipleResponse";
        public const string ZipCodeCorrected = "ZipCodeCorrected";
        public const string ZipMoveMatch = "ZipMoveMatch";
        public const string ResponseCode = "ResponseCode";
        public const string LookupStatus = "LookupStatus";
    }

    /// <summary>
    /// The six input names line up one-for-one with the six source-column property names in
    /// Constants, but the strings differ. For example, "Address1" here against "Address1 Source
    /// Column" there, so the two sets cannot be used interchangeably.
    /// </summary>
    public static class InputColumnNames
    {
        public const string Address1 = "Address1";
        public const string Address2 = "Address2";
        public const string FirmName = "FirmName";
        public const string City = "City";
        public const string State = "State";
        public const string ZipCode = "ZipCode";
    }
}
