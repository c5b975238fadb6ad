/*
 * Holds the OAuth2 settings of a REST connection on top of the base configuration. These cover the
 * authorization, access-token and refresh-token requests, each with its URL, method and body, and
 * where token values and expiry are found in responses.
 */
using GarbeNix.Common.Rest;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuth2ConnectionConfiguration : RestConnectionConfiguration
    {
        /// <summary>
        /// RefreshTokenHeaders starts as an empty list, so it is not null on a newly constructed
        /// object even before a loader fills it.
        /// </summary>
        public RestOAuth2ConnectionConfiguration()
        {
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
