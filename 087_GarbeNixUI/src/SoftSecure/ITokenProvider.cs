/*
 * Gets a TokenResponse from an account services address, a user name, a password and a license
 * manager.
 */
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.UI.SoftSecure
{
    public interface ITokenProvider
    {
        TokenResponse GetTokenResponse(string accountServicesAddress, string userName, string password, IClientLicenseManager clientLicenseManager);
    }
}
