using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// Sends an activation request to the licence service named by the licence manager's
    /// constants. The service's answer, or ServiceUnavailable when it can't be reached, comes back
    /// as the response.
    /// </summary>
    internal class ActivationHandler : IActivationHandler
    {
        public ActivationResponse Activate(IClientLicenseManager clientLicenseManager, ActivationRequest request)
        {
            using (var proxy = new AppServicesProxy())
            {
                proxy.Url = clientLicenseManager.Constants.AppServicesUrl.OriginalString;
                return proxy.PerformActivation(request);
            }
        }
    }
}
