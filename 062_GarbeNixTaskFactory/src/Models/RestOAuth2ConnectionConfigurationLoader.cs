/*
 * Builds a RestOAuth2ConnectionConfiguration from the OAuth2 connection manager XML element by
 * reading one child element per property. It overrides three members of
 * RestConnectionConfigurationLoader: ConnectionManagerElementPath gives where the element sits,
 * GetConnectionConfiguration reads it, and GetBaseConnectionConfiguration returns an empty OAuth2
 * configuration. The inherited GetHeaders parses the refresh-token header list.
 */
using System;
using System.Xml.Linq;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuth2ConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement cmElement)
        {
            // A missing string element becomes string.Empty and a missing method element becomes
            // default(WebRequestMethod). A present method element must hold a WebRequestMethod
            // member name; Enum.Parse is case-sensitive here and throws ArgumentException
            // otherwise. IsBearerToken is false when absent, and when present Convert.ToBoolean
            // accepts "true" or "False" in any case but throws FormatException on a value such as
            // "1". Header elements are looked up relative to cmElement.
            var connConfiguration = new RestOAuth2ConnectionConfiguration
            {
                AuthorizationRequestUrl = cmElement.Element("AuthorizationRequestUrl") != null ? cmElement.Element("AuthorizationRequestUrl").Value : string.Empty, 
                AuthorizationRequestMethod = cmElement.Element("AuthorizationRequestMethod") == null ? default(WebRequestMethod) : (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), cmElement.Element("AuthorizationRequestMethod").Value),
                AuthorizationRequestBody = cmElement.Element("AuthorizationRequestBody") == null ? string.Empty : cmElement.Element("AuthorizationRequestBody").Value,
                GrantCodeQueryStringParameter = cmElement.Element("GrantCodeQueryStringParameter") == null ? string.Empty : cmElement.Element("GrantCodeQueryStringParameter").Value,

                AccessTokenRequestUrl = cmElement.Element("AccessTokenRequestUrl") == null ? string.Empty : cmElement.Element("AccessTokenRequestUrl").Value,
                AccessTokenValidationRequestUrl = cmElement.Element("AccessTokenValidationRequestUrl") == null ? string.Empty : cmElement.Element("AccessTokenValidationRequestUrl").Value,
                AccessTokenRequestBody = cmElement.Element("AccessTokenRequestBody") == null ? string.Empty : cmElement.Element("AccessTokenRequestBody").Value,
                AccessTokenRequestMethod = cmElement.Element("AccessTokenRequestMethod") == null ? default(WebRequestMethod) : (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), cmElement.Element("AccessTokenRequestMethod").Value),
                AccessTokenJsonToken = cmElement.Element("AccessTokenJsonToken") == null ? string.Empty : cmElement.Element("AccessTokenJsonToken").Value,                
                AccessTokenExpiresInJsonToken = cmElement.Element("AccessTokenExpiresInJsonToken") == null ? string.Empty : cmElement.Element("AccessTokenExpiresInJsonToken").Value,
                AccessTokenExpiresInMode = cmElement.Element("AccessTokenExpiresInMode") == null ? string.Empty : cmElement.Element("AccessTokenExpiresInMode").Value,
                IsBearerToken = cmElement.Element("IsBearerToken") != null && Convert.ToBoolean(cmElement.Element("IsBearerToken").Value),

                RefreshTokenRequestUrl = cmElement.Element("RefreshTokenRequestUrl") == null ? string.Empty : cmElement.Element("RefreshTokenRequestUrl").Value,
                RefreshTokenRequestBody = cmElement.Element("RefreshTokenRequestBody") == null ? string.Empty : cmElement.Element("RefreshTokenRequestBody").Value,
                RefreshTokenJsonPath = cmElement.Element("RefreshTokenJsonPath") == null ? string.Empty : cmElement.Element("RefreshTokenJsonPath").Value,
                RefreshTokenRequestMethod = cmElement.Element("RefreshTokenRequestMethod") == null ? default(WebRequestMethod) : (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), cmElement.Element("RefreshTokenRequestMethod").Value),

                RefreshTokenHeaders = GetHeaders(cmElement, "./RefreshTokenHeaders/Header")
            };            

            return connConfiguration;
        }

        /// <summary>
        /// Returns an OAuth2 configuration with only the constructor defaults, such as an empty
        /// RefreshTokenHeaders list.
        /// </summary>
        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            return new RestOAuth2ConnectionConfiguration();
        }

        /// <summary>
        /// The OAuth2 settings are looked for under Configuration/OAuth2ConnectionManager, relative
        /// to the node the base loader evaluates this path against.
        /// </summary>
        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/OAuth2ConnectionManager"; }
        }
    }
}
