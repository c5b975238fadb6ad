using System;
using System.Linq;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;

namespace ZenleTro
{
    /// <summary>
    /// Asks the licence service's update advisor whether there is a newer version of one application.
    /// </summary>
    public sealed class UpdateChecker
    {
        /// <summary>
        /// The update offered for the application, or null when there is none.
        /// </summary>
        /// <exception cref="UpdateAdvisorException">The service did not answer with success.</exception>
        public AppUpdate CheckForUpdate(string productCode, string version)
        {
            if (!ClientLicenseManager.IsInitialized)
            {
                ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants());
            }

            using (var advisor = new UpdateAdvisor())
            {
                return advisor.CheckForUpdates(new[] { new AppDetails(productCode, new FileVersion(version)) })
                    .FirstOrDefault(update => string.Equals(update.ApplicationCode, productCode, StringComparison.OrdinalIgnoreCase));
            }
        }
    }
}
