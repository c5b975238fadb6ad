/*
 * Mutable result of a login attempt carrying a success flag, an error message, the user's claims,
 * tokens and access expiry; as an ITokenPair it can be passed to TokenStore.SetTokensFor.
 */
using System;
using System.Security.Claims;

namespace GarbeNix.LegiTest.HostIntegration.Views
{
    public class LoginResult : ITokenPair
    {
        public bool Success { get; set; }

        public string ErrorMessage { get; set; }

        public ClaimsPrincipal User { get; set; }

        public string AccessToken { get; set; }

        public string IdentityToken { get; set; }

        public string RefreshToken { get; set; }

        public DateTime AccessTokenExpiration { get; set; }
    }
}
