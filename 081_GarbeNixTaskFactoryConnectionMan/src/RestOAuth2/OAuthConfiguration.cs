/*
 * Holds one named set of OAuth endpoint settings as plain auto-properties with no logic,
 * validation or defaults.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2
{
    /// <summary>
    /// Sixteen properties are strings and IsBearerToken is a bool, so a new instance has every
    /// string null and IsBearerToken false until a caller sets them.
    /// </summary>
    public class OAuthConfiguration
    {
        public string Name { get; set; }
        public string AuthorizationRequestUrl { get; set; }
        public string AuthorizationRequestMethod { get; set; }
        public string AuthorizationReturnUrl { get; set; }
        public string GrantCodeQueryStringParameter { get; set; }
        public string AccessTokenRequestUrl { get; set; }
        public string AccessTokenRequestMethod { get; set; }
        public string AccessTokenValidationRequestUrl { get; set; }
        public string AccessTokenRequestUrlQueryParameters { get; set; }
        public string AccessTokenJsonToken { get; set; }
        public string AccessTokenExpiresInJsonToken { get; set; }
        public string AccessTokenExpiresInMode { get; set; }
        public bool IsBearerToken { get; set; }
        public string RefreshTokenRequestUrl { get; set; }
        public string RefreshTokenRequestUrlQueryParameters { get; set; }
        public string RefreshTokenJsonPath { get; set; }
        public string RefreshTokenRequestMethod { get; set; }
    }
}
