/*
 * Holds the OAuth2 settings of a REST connection on top of RestConnectionConfiguration: URL,
 * request method, body and related values for each of the authorization, access-token and
 * refresh-token requests, plus the JSON token names read from the responses.
 */
using System.Collections.Generic;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuth2ConnectionConfiguration : RestConnectionConfiguration
    {
        public RestOAuth2ConnectionConfiguration()
        {
            // Starting with an empty list means a configuration built with this constructor can
            // have headers added without a null check.
            RefreshTokenHeaders = new List<RestApiHeader>();
        }

        public string AuthorizationRequestUrl { get; set; }
        public WebRequestMethod AuthorizationRequestMethod { get; set; }
        public string AuthorizationRequestBody { get; set; }
        public string GrantCodeQueryStringParameter { get; set; }

        public string AccessTokenRequestUrl { get; set; }
        public WebRequestMethod AccessTokenRequestMethod { get; set; }
        public string AccessTokenValidationRequestUrl { get; set; }
        public string AccessTokenRequestBody { get; set; }
        /// <summary>
        /// When the loader finds no matching element, this and the other string settings are set to
        /// string.Empty rather than null.
        /// </summary>
        public string AccessTokenJsonToken { get; set; }
        public string AccessTokenExpiresInJsonToken { get; set; }
        public string AccessTokenExpiresInMode { get; set; }
        public bool IsBearerToken { get; set; }

        public string RefreshTokenRequestUrl { get; set; }
        public string RefreshTokenRequestBody { get; set; }
        public string RefreshTokenJsonPath { get; set; }
        public WebRequestMethod RefreshTokenRequestMethod { get; set; }
        public IList<RestApiHeader> RefreshTokenHeaders { get; set; }
    }
}
