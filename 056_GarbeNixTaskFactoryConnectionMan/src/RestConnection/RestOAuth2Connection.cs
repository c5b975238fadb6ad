/*
 * Wraps the OAuth 2 base connection behind the IRestConnection interface. Requests fill URL
 * placeholders and query pairs from the parameter list, then go through the base class's web
 * request helper; refresh-token settings are copied onto base properties before the base refresh
 * call runs. The remaining members adapt base members to interface shapes: headers are copied
 * between the Header and RestRequestHeader types, the timeout maps onto TimeoutSeconds, and
 * last-call status values are exposed only through the interface.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using GarbeNix.Common;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestOAuth2Connection : OAuth2RestConnection, IRestConnection
    {
        /// <summary>
        /// Parameters named as {Name} in the URL are replaced in place; all others become
        /// Name=Value pairs. Example: "api/{id}/items" with id=5, page=2 gives
        /// "api/5/items?page=2". Pair values are URL-escaped; placeholders take the value as given.
        /// </summary>
        private static string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            // An empty list returns the URL untouched, with no "?" added; a null list would throw
            // here, which is why the public callers check for null first.
            if (!parameters.Any())
                return url;

            //Build the query pieces first
            var queryPieces = new List<string>();

            foreach (var parameter in parameters)
            {
                // Replace changes every occurrence of {Name}, so a placeholder used twice is
                // filled twice, and the value goes in without URL escaping.
                if (url.Contains(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name)))
                {
                    url = url.Replace(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name),
                        parameter.Value.ToString());
                }
                else
                {
                    // Invariant culture keeps the text of numbers fixed before escaping, so 1.5
                    // becomes "1.5" whatever the machine's locale.
                    queryPieces.Add(string.Format(CultureInfo.InvariantCulture, "{0}={1}", parameter.Name,
                        Uri.EscapeDataString(Convert.ToString(parameter.Value, CultureInfo.InvariantCulture))));
                }
            }

            // Added even when every parameter filled a placeholder, so "api/{id}" with id=5 gives
            // "api/5?".
            if (!url.Contains("?"))
                url += "?";

            var qs = string.Join("&", queryPieces.ToArray());

            // If the URL already holds pairs, "&" joins the new pairs to them: "api?a=1" plus b=2
            // gives "api?a=1&b=2".
            if (!string.IsNullOrEmpty(qs) && queryPieces.Count > 0 && !url.EndsWith("?", StringComparison.Ordinal) && !url.EndsWith("&", StringComparison.Ordinal))
                qs = "&" + qs;

            return url + qs;
        }

        /// <summary>
        /// A plain GET with a null body and a null content type.
        /// </summary>
        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            return GetStringFromEndPoint(url, parameters, Enums.WebRequestMethod.Get, null, null);
        }

        public string GetStringFromEndPoint(
            string url, 
            IList<EndpointParameterWithValue> parameters, 
            Enums.WebRequestMethod requestMethod, 
            string postData, 
            string contentType)
        {
            // These checks run before URL building, which would fail on a null list.
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            if (parameters == null) throw new ArgumentNullException("parameters");
            return GetApiWebRequestString(requestMethod, BuildUrlWithParameterQueryString(url, parameters), postData, contentType);
        }

        /// <summary>
        /// The arguments are stored on base properties and remain set on the object after the call;
        /// httpMethod defaults to GET.
        /// </summary>
        public string GetRefreshAccessToken(
            string refreshTokenRequestUrl,
            string refreshTokenRequestParameters,
            string accessTokenJsonPath,
            string refreshToken,
            Enums.WebRequestMethod httpMethod = Enums.WebRequestMethod.Get)
        {
            RefreshTokenRequestUrl = refreshTokenRequestUrl;
            RefreshTokenAccessJsonPath = accessTokenJsonPath;
            RefreshTokenRequestParameters = refreshTokenRequestParameters;
            RefreshToken = refreshToken;
            RefreshTokenHttpRequestMethod = httpMethod;
            return base.GetRefreshAccessToken();
        }

        public new Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return base.ApiReturnFormat; }
            set { base.ApiReturnFormat = value; }
        }

        public new IList<Header> Headers
        {
            // Returns new Header copies on each read, so edits to the returned list or its items
            // do not reach the connection; assign a list back to change the headers.
            get { return base.Headers.Select(x => new Header(x.Name, x.Value)).ToList(); }
            set
            {
                // A null assignment is ignored and leaves the existing headers in place.
                if (value == null) return;
                base.Headers = value.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList();
            }
        }

        public new int ExecutionTimeout
        {
            // Reads and writes the base TimeoutSeconds directly.
            get { return TimeoutSeconds; }
            set { TimeoutSeconds = value; }
        }

        public DateTime? TokenExpiration { get; set; }

        public string AccessToken
        {
            get { return base.AccessToken; }
            set { base.AccessToken = value; }
        }

        #region IRestConnection Implementation
        /// <summary>
        /// Explicit implementations: these members are reachable only through an IRestConnection
        /// reference and forward to the base members.
        /// </summary>
        string IRestConnection.LastUrl
        {
            get { return base.LastUrl; }
        }

        IWebProxy IRestConnection.Proxy
        {
            get { return base.Proxy; }
            set { base.Proxy = value; }
        }

        int IRestConnection.LastStatus
        {
            get { return base.LastStatus; }
        }

        string IRestConnection.LastStatusMessage
        {
            get { return base.LastStatusMessage; }
        }
        #endregion

    }
}
