using System;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.UI.SoftSecure;

namespace NotebookDesigners
{
    /// <summary>
    /// Provides access to issues tokens against account services.
    /// </summary>
    internal class DefaultTokenProvider : ITokenProvider
    {
        /// <summary>
        /// Gets a token response.
        /// </summary>
        /// <param name="accountServicesAddress">The account services address.</param>
        /// <param name="userName">Name of the user.</param>
        /// <param name="password">The password.</param>
        /// <param name="clientLicenseManager">The client license manager.</param>
        /// <returns></returns>
        /// <exception cref="System.ArgumentNullException">
        /// accountServicesAddress
        /// or
        /// userName
        /// or
        /// password
        /// or
        /// clientLicenseManager
        /// </exception>
        public TokenResponse GetTokenResponse(string accountServicesAddress, string userName, string password, IClientLicenseManager clientLicenseManager)
        {
            // All four arguments are checked before any network call. Empty strings throw
            // ArgumentNullException just as null does.
            if (string.IsNullOrEmpty(accountServicesAddress))
            {
                throw new ArgumentNullException("accountServicesAddress");
            }

            if (string.IsNullOrEmpty(userName))
            {
                throw new ArgumentNullException("userName");
            }

            if (string.IsNullOrEmpty(password))
            {
                throw new ArgumentNullException("password");
            }

            if (clientLicenseManager == null)
            {
                throw new ArgumentNullException("clientLicenseManager");
            }

            // Client id, secret and scope come from the license manager's Constants. TokenClient
            // throws if that client id is null or empty.
            var tokenClient = new TokenClient(accountServicesAddress, clientLicenseManager.Constants.AccountServicesClientId, clientLicenseManager.Constants.AccountServicesClientSecret);
            // Past the argument checks, failures come back inside the TokenResponse rather than as
            // exceptions.
            return tokenClient.RequestResourceOwnerPasswordAsync(userName, password, clientLicenseManager.Constants.AccountServicesScopeId);
        }
    }
}
