// Stand-in for the native ZIP+4 address-matching library that GarbeNix.Common.AddressVerification calls.
// No such library or address database exists here: nothing is ever opened, and every call answers as the
// library does when its database is missing (open and lookups fail with the "not ready" code, searches
// find nothing, and the state names the missing database).
namespace AddressVerification
{
    public static class Zip4Native
    {
        /// <summary>
        /// The code the library gives while no database is open ("not ready").
        /// </summary>
        private const int NotReady = 2;

        private static string _databasePath;
        private static string _requestedPath;

        public static int Open(string databasePath)
        {
            _databasePath = databasePath;
            return NotReady;
        }

        public static int Inquire(AddressRequest request)
        {
            _requestedPath = request?.Address.DeliveryLine;
            return NotReady;
        }

        /// <summary>
        /// Fills the state of the last open: its message, diagnostics, error code, file code and file.
        /// </summary>
        public static int QueryState(CityStateResult result)
        {
            var path = _requestedPath ?? _databasePath;
            result.AmsDataFileVersion = "The address database is not open.";
            result.CdbDataFileVersion = string.Format(System.Globalization.CultureInfo.InvariantCulture, "No address database was found in '{0}'.", path);
            result.LacsLinkDataFileVersion = NotReady;
            result.SuiteLinkDataFileVersion = 0;
            result.SystemLibraryFileVersion = path;
            return NotReady;
        }

        public static int FindZip(string value) { return 0; }

        public static int FindState(string value) { return 0; }

        public static int GetRecordCount() { return 0; }

        public static int Lookup(RawAddressInquiry inquiry) { return NotReady; }

        public static int GetResultCount(RawAddressInquiry inquiry, int page) { return 0; }

        public static int GetAbbreviation(RawAddressInquiry inquiry, GarbeNix.Common.AddressVerification.Zip4Wrapper.TAbbrSt abbreviation) { return NotReady; }

        public static int GetStatusCode(RawAddressInquiry inquiry) { return NotReady; }

        public static int FetchNextPage(RawAddressInquiry inquiry) { return NotReady; }

        public static int GetLookupStatus(RawAddressInquiry inquiry) { return NotReady; }

        public static string GetDatabaseVersion() { return string.Empty; }

        public static string GetDatabaseName() { return string.Empty; }

        public static int GetZip4Info(Zip4Info info) { return NotReady; }

        public static int GetLicenseStatus() { return 0; }

        public static int GetSystemStatus() { return 0; }
    }
}
