/*
 * Keeps one shared Verifier around a single Zip4Database object and routes opening, configuration
 * reads, key calls and address lookups through it. Open and GetConfiguration both pass the five
 * data paths to the wrapper's VerifyAddress and treat a positive code as failure. The address
 * VerifyAddress builds a lookup, may refine it once and turns it into a VerficationResult. Dispose
 * clears both the wrapper and the shared instance, so the next GetInstance builds a new one.
 */
using System;
using System.Linq;
using AddressVerification;
using GarbeNix.Common.AddressVerification.Zip4Wrapper;

namespace GarbeNix.Common.AddressVerification
{
    public class Verifier : IDisposable
    {
        private Zip4Database _pInvoke;
        /// <summary>
        /// Shared by every caller of GetInstance until ReleaseNative sets it back to null.
        /// </summary>
        private static Verifier _instance;

        private Verifier(string pathToAmsFiles)
        {
            _pInvoke = new Zip4Database(pathToAmsFiles);
        }

        /// <summary>
        /// Only the first call's path is used. Later calls return the existing object and ignore
        /// pathToAmsFiles until it has been disposed.
        /// </summary>
        public static Verifier GetInstance(string pathToAmsFiles)
        {
            return _instance ?? (_instance = new Verifier(pathToAmsFiles));
        }

        /// <summary>
        /// Returns null if a connection cannot be made with the files at the paths provided.
        /// </summary>
        public AmsConfiguration GetConfiguration(string amsPath, string dpvPath, string lacsLinkPath, string suitelinkPath, string systemPath)
        {
            // systemPath is passed fourth and suitelinkPath fifth, swapped from this method's own
            // parameter order.
            var returnCode = _pInvoke.VerifyAddress(amsPath, dpvPath, lacsLinkPath, systemPath, suitelinkPath);
            // A positive code is treated as failure here, as in Open.
            if(returnCode > 0)
                return null;
            var dpvKey = GetDpvKey();
            var llkKey = GetLlkKey();
            CityStateResult configData;
            // The status that GetState returns is ignored here, and only the filled configData is
            // used.
            _pInvoke.GetState(out configData);
            // Only a zero or negative code reaches this point, because positive codes have already
            // returned null.
            return new AmsConfiguration(returnCode,
                                        configData.AmsDataFileVersion,
                                        configData.CdbDataFileVersion,
                                        configData.LacsLinkDataFileVersion,
                                        configData.SuiteLinkDataFileVersion, 
                                        configData.SystemLibraryFileVersion,
                                        dpvKey,
                                        llkKey);
        }

        /// <summary>
        /// A zero or negative code counts as success. A positive code goes to HandleOpenException,
        /// which always throws.
        /// </summary>
        public void Open(string amsPath, string dpvPath, string lacsLinkPath, string suitelinkPath, string systemPath)
        {
            var returnCode = _pInvoke.VerifyAddress(amsPath, dpvPath, lacsLinkPath, systemPath, suitelinkPath);
            if (returnCode > 0)
                HandleOpenException(returnCode);
        }

        private void HandleOpenException(int returnCode)
        {
            CityStateResult configData;
            // The state is read before Dispose, because Dispose sets _pInvoke to null. The
            // exception carries both the open code and this code. Disposing also clears the shared
            // instance, so a retry needs a new GetInstance.
            var configReturnCode = _pInvoke.GetState(out configData);
            Dispose();
            throw new OpenConfigurationException(configData.AmsDataFileVersion, returnCode, configData.CdbDataFileVersion, configReturnCode, configData.SuiteLinkDataFileVersion, configData.SystemLibraryFileVersion);
        }

        public string GetDpvKey()
        {
            return _pInvoke.GetDatabaseVersion();
        }

        public string GetLlkKey()
        {
            return _pInvoke.GetDatabaseName();
        }

        public int GetCodeAmsExpirationDays()
        {
            return _pInvoke.GetSystemStatus();
        }

        public int GetDataAmsDataExpiration()
        {
            return _pInvoke.GetLicenseStatus();
        }

        public bool SetDpvKey(string key)
        {
            return _pInvoke.IsZipValid(key);
        }

        public bool SetLlkKey(string key)
        {
            return _pInvoke.IsStateValid(key);
        }

        public VerficationResult VerifyAddress(string firmName, string address, string address2, string city, string state, string zip)
        {
            var inquiry = _pInvoke.CreateLookup(zip, address, city, state, address2, firmName);
            var returnCode = inquiry.AssignmentRetCode;
            // returnCode is read only once, so at most one of these two refinements runs.
            if (returnCode == 22)
            {
                _pInvoke.GetLookupStatus(ref inquiry);
            }
            if (returnCode == 32)
            {
                _pInvoke.GetStatusCode(ref inquiry);
            }
            Zip4Wrapper.TAbbrSt stateName;
            _pInvoke.GetAbbreviation(ref inquiry, out stateName);
            var result = VerficationResult.CreateFromResponse(inquiry, stateName);
            // Only these two response codes get the candidate list. For every other code,
            // AddressRecords stays as CreateFromResponse left it.
            if (result.ResponseCode != AddressInquiryResponseCode.MultipleAddressesFound &&
                result.ResponseCode != AddressInquiryResponseCode.MoreSpecificAddressCouldBeFound)
                return result;

            result.AddressRecords = _pInvoke.GetCityRecords(inquiry).Select(AddressRecord.CreateFrom).ToList();
            return result;
        }

        internal void ReleaseNative()
        {
            var pin = _pInvoke;
            if (pin != null)
            {
                // The value returned by GetRecordCount is discarded.
                pin.GetRecordCount();
            }
            _instance = null;
            // After this, any method on this object that uses _pInvoke throws
            // NullReferenceException.
            _pInvoke = null;
        }

        /// <summary>
        /// Passes false, which releases nothing, so cleanup happens only through an explicit
        /// Dispose().
        /// </summary>
        ~Verifier()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // The finalizer is suppressed because release has already run and the finalizer path
            // has no work left.
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                //dispose managed state
                ReleaseNative();
            }
        }
    }
}
