using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// Provides methods to handle response from <see cref="IClientLicenseManager"/> and for activating a product manually instead of going through the system keychain.
    /// </summary>
    public interface IActivationHandler
    {
        /// <summary>
        /// Activates the specified product based on the response and another request to determine which items still need attention.
        /// </summary>
        /// <param name="clientLicenseManager">The client license manager making activation requests.</param>
        /// <param name="request">The activation request to follow up on.</param>
        /// <returns>The response to the activation request, whether exited cleanly, caught an error, or anything in between.</returns>
        ActivationResponse Activate(IClientLicenseManager clientLicenseManager, ActivationRequest request);
    }
}
