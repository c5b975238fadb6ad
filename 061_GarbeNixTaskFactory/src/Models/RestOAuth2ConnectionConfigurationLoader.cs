/*
 * Fills a RestOAuth2ConnectionConfiguration from the OAuth2ConnectionManager element for the base
 * loader, which then adds the shared parameters, headers and endpoints. Each setting comes from a
 * direct child element of the same name. Missing text settings become empty strings, missing
 * request methods become Get, and a missing IsBearerToken becomes false.
 */
using System;
using System.Xml.Linq;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuth2ConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        /// <summary>
        /// Element() matches only direct children with that exact name and no namespace. Method
        /// values go through case-sensitive Enum.Parse, so an unknown name throws
        /// ArgumentException. IsBearerToken goes through Convert.ToBoolean, which throws
        /// FormatException for anything but true or false. Refresh-token headers come from
        /// RefreshTokenHeaders/Header through the base GetHeaders. cmElement must not be null, so a
        /// document without the OAuth2ConnectionManager element fails here with
        /// NullReferenceException.
        /// </summary>
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement cmElement)
        {
            return new RestOAuth2ConnectionConfiguration()
            {
               AuthorizationRequestUrl = cmElement.Element("AuthorizationRequestUrl") == null ? string.Empty : cmElement.Element("AuthorizationRequestUrl").Value,
               AuthorizationRequestMethod = cmElement.Element("AuthorizationRequestMethod") == null ? WebRequestMethod.Get :  (WebRequestMethod) Enum.Parse(typeof(WebRequestMethod),cmElement.Element("AuthorizationRequestMethod").Value),
               AuthorizationRequestBody = cmElement.Element("AuthorizationRequestBody") == null ? string.Empty : cmElement.Element("AuthorizationRequestBody").Value,
               GrantCodeQueryStringParameter = cmElement.Element("GrantCodeQueryStringParameter") == null ? string.Empty : cmElement.Element("GrantCodeQueryStringParameter").Value,

               AccessTokenRequestUrl = cmElement.Element("AccessTokenRequestUrl") == null ? string.Empty : cmElement.Element("AccessTokenRequestUrl").Value,
               AccessTokenValidationRequestUrl = cmElement.Element("AccessTokenValidationRequestUrl") == null ? string.Empty : cmElement.Element("AccessTokenValidationRequestUrl").Value,
               AccessTokenRequestBody = cmElement.Element("AccessTokenRequestBody") == null ? string.Empty : cmElement.Element("AccessTokenRequestBody").Value,
               AccessTokenRequestMethod = cmElement.Element("AccessTokenRequestMethod") == null ? WebRequestMethod.Get :  (WebRequestMethod) Enum.Parse(typeof(WebRequestMethod),cmElement.Element("AccessTokenRequestMethod").Value),
               AccessTokenJsonToken = cmElement.Element("AccessTokenJsonToken") == null ? string.Empty : cmElement.Element("AccessTokenJsonToken").Value,
               AccessTokenExpiresInJsonToken = cmElement.Element("AccessTokenExpiresInJsonToken") == null ? string.Empty : cmElement.Element("AccessTokenExpiresInJsonToken").Value,
               AccessTokenExpiresInMode = cmElement.Element("AccessTokenExpiresInMode") == null ? string.Empty : cmElement.Element("AccessTokenExpiresInMode").Value,
               IsBearerToken = cmElement.Element("IsBearerToken") != null && Convert.ToBoolean(cmElement.Element("IsBearerToken").Value),

               RefreshTokenRequestUrl = cmElement.Element("RefreshTokenRequestUrl") == null ? string.Empty : cmElement.Element("RefreshTokenRequestUrl").Value,
               RefreshTokenRequestBody = cmElement.Element("RefreshTokenRequestBody") == null ? string.Empty : cmElement.Element("RefreshTokenRequestBody").Value,
               RefreshTokenJsonPath = cmElement.Element("RefreshTokenJsonPath") == null ? string.Empty : cmElement.Element("RefreshTokenJsonPath").Value,
               RefreshTokenRequestMethod = cmElement.Element("RefreshTokenRequestMethod") == null ? WebRequestMethod.Get :  (WebRequestMethod) Enum.Parse(typeof(WebRequestMethod),cmElement.Element("RefreshTokenRequestMethod").Value),
               RefreshTokenHeaders = GetHeaders(cmElement, "./RefreshTokenHeaders/Header")


            };
        }


        /// <summary>
        /// Resolved from the document node, so the root element must be Configuration with an
        /// OAuth2ConnectionManager child.
        /// </summary>
        protected override string ConnectionManagerElementPath => "./Configuration/OAuth2ConnectionManager";
    }
}
