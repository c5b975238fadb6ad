/*
 * Declares the configuration values a concrete constants class must supply, and derives byte
 * arrays from the license block password on first use. Each Get method derives 16 bytes with
 * Uniques.Get and caches them in a field, so after the first call it returns the cached array
 * without deriving again.
 */
namespace GarbeNix.Common.SoftSecure
{
    using System;

    public abstract class SoftSecureConstants
    {
        private byte[] licenseBlockPasswordBytes;
        private byte[] licenseBlockSaltBytes;

        protected SoftSecureConstants()
        {
        }

        public abstract string AccountServicesClientId { get; }

        public abstract string AccountServicesClientSecret { get; }

        public abstract string AccountServicesScopeId { get;  }

        public abstract Uri AccountServicesUrl { get; }

        public abstract Uri AppServicesUrl { get; }

        public abstract string LicenseBlockPassword { get; }

        public abstract string LicenseBlockSalt { get; }

        public abstract string LicensePublicKeyXml { get; }

        public byte[] GetLicenseBlockPasswordBytes()
        {
            // Derived with 1235 iterations. The cached array itself is returned, not a copy, so a
            // caller that changes it also changes what later calls return.
            return this.licenseBlockPasswordBytes ??
                    (this.licenseBlockPasswordBytes = Uniques.Get(this.LicenseBlockPassword, 128, 1235));
        }

        public byte[] GetLicenseBlockSaltBytes()
        {
            // Uses 1105 iterations, so for the same input its bytes differ from those
            // GetLicenseBlockPasswordBytes returns.
            return this.licenseBlockSaltBytes ??
                    (this.licenseBlockSaltBytes = Uniques.Get(this.LicenseBlockPassword, 128, 1105));
        }
    }
}
