/*
 * Requests an account-services token using the OAuth resource-owner password grant. The four
 * inputs are checked first. A TokenClient is then built from the address plus the client id and
 * secret found in the license manager's constants, and it requests a token for the given user with
 * the constants' scope id.
 */
using System;
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.UI.SoftSecure
{
    internal class TokenProvider : ITokenProvider
    {
        public TokenResponse GetTokenResponse(string accountServicesAddress, string userName, string password, IClientLicenseManager clientLicenseManager)
        {
            // IsNullOrEmpty rejects empty strings as well as null, and both cases raise
            // ArgumentNullException naming the parameter.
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

            // The client id, secret and scope are never passed in by the caller; they always come
            // from clientLicenseManager.Constants, which is why a null manager is rejected above.
            var client = new TokenClient(accountServicesAddress, clientLicenseManager.Constants.AccountServicesClientId, clientLicenseManager.Constants.AccountServicesClientSecret);
            return client.RequestResourceOwnerPasswordAsync(userName, password, clientLicenseManager.Constants.AccountServicesScopeId);
        }
    }
}
