using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.XPath;
using Newtonsoft.Json.Linq;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// A REST connection that sends an OAuth 2 access token with every request and can get a new access token
    /// from a refresh token.
    /// </summary>
    public class OAuth2RestConnection : RestConnection
    {
        public string AccessToken { get; set; }

        /// <summary>
        /// True sends "Authorization: Bearer &lt;token&gt;"; false sends "Authorization: OAuth &lt;token&gt;".
        /// </summary>
        public bool IsBearerToken { get; set; }

        public string ApiKey { get; set; }

        public string ApiSecret { get; set; }

        public string RefreshToken { get; set; }

        public string RefreshTokenRequestUrl { get; set; }

        /// <summary>
        /// Where the access token is in the refresh answer: a JSON path, an XPath, or for the String format
        /// "pattern;BODY;groupIndex".
        /// </summary>
        public string RefreshTokenAccessJsonPath { get; set; }

        /// <summary>
        /// The refresh parameters, "name=value&amp;...": the query string of a GET, the form body otherwise.
        /// </summary>
        public string RefreshTokenRequestParameters { get; set; }

        public WebRequestMethod RefreshTokenHttpRequestMethod { get; set; } = WebRequestMethod.Post;

        public ApiReturnFormat ApiReturnFormat { get; set; } = ApiReturnFormat.Json;

        protected override void SetRequestSettings(WebRequest webRequest)
        {
            if (webRequest == null)
            {
                throw new ArgumentNullException("webRequest");
            }

            if (!string.IsNullOrEmpty(AccessToken))
            {
                webRequest.Headers[HttpRequestHeader.Authorization] =
                    (IsBearerToken ? "Bearer " : "OAuth ") + AccessToken;
            }
        }

        /// <summary>
        /// Asks RefreshTokenRequestUrl for a new access token, keeps it in AccessToken and returns it.
        /// </summary>
        public string GetRefreshAccessToken()
        {
            if (string.IsNullOrEmpty(RefreshTokenRequestUrl))
            {
                throw new InvalidOperationException("The refresh token request url is missing.");
            }

            var url = RefreshTokenRequestUrl;
            string postData = null;
            string contentType = null;
            var parameters = RefreshTokenRequestParameters ?? string.Empty;
            if (RefreshTokenHttpRequestMethod == WebRequestMethod.Get)
            {
                if (parameters.Length > 0)
                {
                    url += (url.Contains("?") ? "&" : "?") + parameters;
                }
            }
            else
            {
                postData = parameters;
                contentType = "application/x-www-form-urlencoded";
            }

            var response = GetApiWebRequestString(RefreshTokenHttpRequestMethod, url, postData, contentType);
            var token = ReadToken(response);
            if (!string.IsNullOrEmpty(token))
            {
                AccessToken = token;
            }
            return token;
        }

        private string ReadToken(string response)
        {
            if (string.IsNullOrEmpty(response))
            {
                return string.Empty;
            }

            var path = RefreshTokenAccessJsonPath;
            switch (ApiReturnFormat)
            {
                case ApiReturnFormat.Xml:
                    using (var reader = new StringReader(response))
                    {
                        var element = XDocument.Load(reader).XPathSelectElements(string.IsNullOrEmpty(path) ? "/*" : path).FirstOrDefault();
                        return element == null ? string.Empty : element.Value;
                    }
                case ApiReturnFormat.String:
                    if (string.IsNullOrEmpty(path))
                    {
                        return response;
                    }
                    var parts = path.Split(';');
                    var group = parts.Length > 2 ? Convert.ToInt32(parts[2], CultureInfo.InvariantCulture) : 0;
                    var match = Regex.Match(response, parts[0]);
                    return match.Success ? match.Groups[group].Value : string.Empty;
                default:
                    var json = JToken.Parse(response);
                    var selected = string.IsNullOrEmpty(path) || path == "/" ? json.SelectToken("access_token") : json.SelectToken(path);
                    return selected == null ? string.Empty : selected.ToString();
            }
        }
    }
}
