/*
 * Immutable access and refresh token pair that TokenStore builds for each server. Its constructor
 * throws ArgumentNullException for null, empty or whitespace tokens, so every instance holds two
 * non-blank values.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration
{
    public class TokenStoreEntry : ITokenPair
    {
        public TokenStoreEntry(string accessToken, string refreshToken)
        {
            if (string.IsNullOrWhiteSpace(accessToken)) throw new ArgumentNullException(nameof(accessToken));
            if (string.IsNullOrWhiteSpace(refreshToken)) throw new ArgumentNullException(nameof(refreshToken));

            AccessToken = accessToken;
            RefreshToken = refreshToken;
        }

        public string AccessToken { get; }

        public string RefreshToken { get; }
        
    }
}
