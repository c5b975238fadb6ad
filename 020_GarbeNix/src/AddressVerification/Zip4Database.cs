/*
 * Wraps a native ZIP+4 address database behind one class, opening it from a directory and then
 * forwarding state, ZIP, address and lookup queries to Zip4Native. Every native call runs inside
 * one lock shared by all instances, so calls from different threads or instances never run at the
 * same time. Lookups follow a sequence: CreateLookup builds and runs a RawAddressInquiry, and that
 * same inquiry is then passed to the count, status, abbreviation and paging methods. Positive
 * lookup codes become exceptions, while most other methods return the native integer unchanged for
 * the caller to interpret.
 */
namespace AddressVerification
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    internal class Zip4Database
    {
        /// <summary>
        /// Fails with DirectoryNotFoundException before touching the native layer if the path is
        /// not an existing directory; otherwise the database is opened while holding the shared
        /// lock.
        /// </summary>
        internal Zip4Database(string databasePath)
        {
            if (!System.IO.Directory.Exists(databasePath))
            {
                throw new System.IO.DirectoryNotFoundException(databasePath);
            }
            lock (SyncRoot)
            {
                Zip4Native.Open(databasePath);
            }
        }
        /// <summary>
        /// Static, so one lock covers every instance. It is initialized before any constructor
        /// runs, even though it is declared after the constructor.
        /// </summary>
        private static readonly object SyncRoot = new object();
        internal int GetState(out CityStateResult result)
        {
            lock (SyncRoot)
            {
                // A fresh result object is created on each call and filled in by the native query.
                result = new CityStateResult();
                return Zip4Native.QueryState(result);
            }
        }
        internal int VerifyAddress(string address, string secondaryAddress, string city, string state, string zipCode)
        {
            // The same address string is copied into every line field, while urbanization, third
            // line and firm are cleared. Only the native call runs under the lock, so building the
            // request does not block other callers.
            AddressRequest request = new AddressRequest();
            request.Address.DeliveryLine = address;
            request.Address.StandardizedLine = address;
            request.Address.InputLine = address;
            request.Address.UrbanizationName = null;
            request.Address.OriginalLine = address;
            request.Address.ParsedLine = address;
            request.Address.SecondaryLine = secondaryAddress;
            request.Address.ThirdLine = null;
            request.Address.FirmName = null;
            request.Address.PrimaryLine = address;
            request.Address.StreetLine = address;
            request.Address.City = city;
            request.Address.State = state;
            request.Address.ZipCode = zipCode;
            request.FirmSearch = 'N';
            request.AddressStandardization = 'Y';
            request.CityAbbreviation = 'Y';
            request.AliasMatching = 'N';
            request.ExtendedMatching = 'N';
            request.DeliveryPointCode = 'Y';
            request.CarrierRoute = 'Y';
            AddressRequest inquiry = request;
            lock (SyncRoot)
            {
                return Zip4Native.Inquire(inquiry);
            }
        }
        internal bool IsZipValid(string value)
        {
            lock (SyncRoot)
            {
                // True only for a positive native result; zero or negative means not found.
                return Zip4Native.FindZip(value) > 0;
            }
        }
        internal bool IsStateValid(string value)
        {
            lock (SyncRoot)
            {
                return Zip4Native.FindState(value) > 0;
            }
        }
        internal int GetRecordCount()
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetRecordCount();
            }
        }
        internal RawAddressInquiry CreateLookup(string zipCode, string street, string city, string state, string secondary, string firm)
        {
            lock (SyncRoot)
            {
                RawAddressInquiry inquiry = new RawAddressInquiry(street, city, zipCode, state, secondary, firm);
                // Runs while the lock is held, so the inquiry is never seen half-filled by another
                // caller. A positive code throws, and zero or a negative code returns the inquiry
                // for the follow-up methods.
                int code = Zip4Native.Lookup(inquiry);
                if (code > 0)
                {
                    ThrowVerificationError(code);
                }
                return inquiry;
            }
        }
        internal int GetResultCount(ref RawAddressInquiry inquiry)
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetResultCount(inquiry, 0);
            }
        }
        internal int GetAbbreviation(ref RawAddressInquiry inquiry, out GarbeNix.Common.AddressVerification.Zip4Wrapper.TAbbrSt abbreviation)
        {
            lock (SyncRoot)
            {
                // The caller receives a new abbreviation structure that the native call fills.
                abbreviation = new GarbeNix.Common.AddressVerification.Zip4Wrapper.TAbbrSt();
                return Zip4Native.GetAbbreviation(inquiry, abbreviation);
            }
        }
        internal int GetStatusCode(ref RawAddressInquiry inquiry)
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetStatusCode(inquiry);
            }
        }
        internal List<AddressResultItem> GetCityRecords(RawAddressInquiry inquiry)
        {
            lock (SyncRoot)
            {
                List<AddressResultItem> results = new List<AddressResultItem>();
                int pageIndex = 0;
                // Results come in pages of ten. For example, with ResponseCount 25, items 0–9 are
                // read at page positions 0–9. At i=10 and again at i=20, the next page is fetched
                // and the position resets, so items 20–24 are read at positions 0–4.
                for (int i = 0; i < inquiry.ResponseCount; i++)
                {
                    if (i != 0 && i % 10 == 0)
                    {
                        pageIndex = 0;
                        // A positive result from fetching a page stops the loop, and the records
                        // gathered so far are returned without an error.
                        if (Zip4Native.FetchNextPage(inquiry) > 0)
                        {
                            break;
                        }
                    }
                    results.Add(inquiry.GetItem(pageIndex));
                    pageIndex++;
                }
                return results;
            }
        }
        internal int GetLookupStatus(ref RawAddressInquiry inquiry)
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetLookupStatus(inquiry);
            }
        }
        private static void ThrowVerificationError(int code)
        {
            // Codes 1 to 3 get a message; any other code still throws, with an empty message. For
            // example, code 2 produces "...Error code is '2'. Error message is 'The USPS Address
            // Matching System not ready'".
            string message = string.Empty;
            if (code == 1)
            {
                message = "The USPS Address Matching System issued a system error";
            }
            else if (code == 2)
            {
                message = "The USPS Address Matching System not ready";
            }
            else if (code == 3)
            {
                message = "DVD has expired.";
            }
            throw new GarbeNix.Common.AddressVerification.Zip4Wrapper.AddressInquiryException(string.Format(CultureInfo.InvariantCulture, "Could not verify the address because the USPS verification system returned an error code. Error code is '{0}'. Error message is '{1}'", code, message));
        }
        internal string GetDatabaseVersion()
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetDatabaseVersion();
            }
        }
        internal Zip4Info CreateZip4Info()
        {
            lock (SyncRoot)
            {
                // The native call fills the new info object, and it is returned only after that
                // call has finished under the lock.
                Zip4Info info = new Zip4Info();
                Zip4Native.GetZip4Info(info);
                return info;
            }
        }
        internal string GetDatabaseName()
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetDatabaseName();
            }
        }
        internal int GetLicenseStatus()
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetLicenseStatus();
            }
        }
        internal int GetSystemStatus()
        {
            lock (SyncRoot)
            {
                return Zip4Native.GetSystemStatus();
            }
        }
    }
}
