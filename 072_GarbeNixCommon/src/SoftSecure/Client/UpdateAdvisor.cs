using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// Asks the licence service which updates there are for the installed applications.
    /// </summary>
    public class UpdateAdvisor : IDisposable
    {
        private readonly AppServicesProxy proxy;

        public UpdateAdvisor()
        {
            proxy = new AppServicesProxy { Url = ClientLicenseManager.Instance.Constants.AppServicesUrl.OriginalString };
        }

        /// <exception cref="UpdateAdvisorException">The service answered with anything but success.</exception>
        public IEnumerable<AppUpdate> CheckForUpdates(IEnumerable<AppDetails> appDetails)
        {
            if (appDetails == null)
            {
                throw new ArgumentNullException("appDetails");
            }

            var response = proxy.CheckUpdates(new UpdateAdvisorRequest(appDetails));
            if (response.Result != AdvisorResult.Success)
            {
                throw new UpdateAdvisorException(response.Result);
            }

            return UpdateAdvisorUtility.AggregateApplicationUpdates(response.ApplicationsUpdates ?? new List<AppUpdates>()).ToList();
        }

        public void Dispose()
        {
            proxy.Dispose();
        }
    }
}
