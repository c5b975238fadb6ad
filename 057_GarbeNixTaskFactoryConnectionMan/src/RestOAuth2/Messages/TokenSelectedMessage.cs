/*
 * Mutable bag of token and refresh-request settings. The constructor sets six of the strings to
 * empty, and ApiKey and ApiSecret default to empty through their initializers, so every string
 * property starts non-null. The two header lists start as null, IsBearerToken starts false, and
 * RefreshTokenRequestMethod starts at the enum's default value.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages
{
    public class TokenSelectedMessage {
        public TokenSelectedMessage()
        {
            AccessToken = string.Empty;
            ExpiresIn = string.Empty;
            RefreshToken = string.Empty;
            RefreshTokenRequestUrl = string.Empty;
            RefreshTokenRequestUrlQueryParameters = string.Empty;
            AccessTokenJsonPath = string.Empty;
        }

        public string AccessToken { get; set; }
        public string ExpiresIn { get; set; }
        public bool IsBearerToken { get; set; }
        public string RefreshToken { get; set; }
        public Enums.WebRequestMethod RefreshTokenRequestMethod { get; set; }
        public List<Header> RefreshTokenHeaders { get; set; }
        public List<Header> Headers { get; set; }
        public string RefreshTokenRequestUrl { get; set; }
        public string RefreshTokenRequestUrlQueryParameters { get; set; }
        public string AccessTokenJsonPath { get; set; }
        public string ApiKey { get; set; }= string.Empty;
        public string ApiSecret { get; set; }= string.Empty;
    }
}
