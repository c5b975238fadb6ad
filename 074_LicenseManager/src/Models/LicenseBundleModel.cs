/*
 * Display model for one activation key: its key, issue date and trial flag come from the license
 * passed in, its dates become long-date strings in the current culture, and it holds every license
 * sharing that key.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.Common.SoftSecure;

namespace LicenseManager.Models
{
    public class LicenseBundleModel
    {
        public LicenseBundleModel( LicenseDetails license )
        {
            if ( license == null )
            {
                throw new ArgumentNullException("license");
            }

            ActivationKey = license.ActivationKey;
            Issued = license.Issued;
            // A missing expiry shows as "N/A".
            Expiry = license.Expiry?.ToString("D", CultureInfo.CurrentCulture) ?? "N/A";
            MaintenanceExpiry = license.MaintenanceExpiry.ToString("D", CultureInfo.CurrentCulture);
            IsTrial = license.IsTrial;

            // The list starts with this license, and the view model appends later ones with the
            // same key.
            Licenses = new List<LicenseDetails> {license};
        }

        public string Expiry { get; set; }
        public string MaintenanceExpiry { get; set; }
        public bool IsTrial { get; set; }
        public DateTime Issued { get; set; }
        public string ActivationKey { get; private set; }
        public IList<LicenseDetails> Licenses { get; private set; }
    }
}
