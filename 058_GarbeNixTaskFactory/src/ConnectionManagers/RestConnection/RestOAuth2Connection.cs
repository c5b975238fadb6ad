/*
 * Adapts an OAuth2 REST connection to the connection-manager interface by converting this layer's
 * enums and headers to and from the base connection's types. A request goes through
 * GetStringFromEndPoint, which checks the URL and the parameter list, folds the parameters into
 * the URL, and sends the result through the base web request with the chosen method. Refresh-token
 * settings are stored on the base before its refresh call runs, and the explicit interface members
 * pass straight through to the base.
 */
using GarbeNix.Common.Rest;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{

    public class RestOAuth2Connection : OAuth2RestConnection, IRestConnection
    {
        #region constructors
        public RestOAuth2Connection()
        {
        }
        #endregion
        #region private methods
        /// <summary>
        /// Parameters named in a {Name} placeholder are substituted into the URL as their plain
        /// ToString text. All others are URL-escaped using the invariant culture and appended as
        /// name=value pairs. For example, "items/{id}" with id=5 and top=10 becomes
        /// "items/5?&amp;top=10".
        /// </summary>
        private static string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            // An empty list returns the URL unchanged, without adding a "?".
            if (!parameters.Any())
            {
                return url;
            }
            var queryStringParameters = new List<string>();
            foreach (var p in parameters)
            {
                if (url.Contains(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", p.Name)))
                {
                    url = url.Replace(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", p.Name), p.Value.ToString());

                }
                else
                {
                    queryStringParameters.Add(string.Format(CultureInfo.InvariantCulture, "{0}={1}", p.Name, Uri.EscapeDataString(Convert.ToString(p.Value, CultureInfo.InvariantCulture))));
                }
            }
            if (!url.Contains("?"))
            {
                url += "?";
            }

            var allParamsAsString = string.Join("&", queryStringParameters.ToArray());
            if (!string.IsNullOrEmpty(allParamsAsString))
            {
                // An "&" is added in front when the URL has no "&" yet, or has one that is not at
                // its end, so "a?x=1&y=2" plus q=3 gives "a?x=1&y=2&q=3".
                if (queryStringParameters.Count > 0)
                {
                    if (!url.Contains("&"))
                    {
                        if (url.Contains("?"))
                        {
                            allParamsAsString = "&" + allParamsAsString;
                        }
                    }
                    else if (!url.EndsWith("&"))
                    {
                        allParamsAsString = "&" + allParamsAsString;
                    }
                }
            }
            return url + allParamsAsString;
        }
        #endregion
        #region public methods
        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            return GetStringFromEndPoint(url, parameters, Enums.WebRequestMethod.Get, null, null);
        }
        /// <exception cref = "ArgumentNullException" />
        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters,
            Enums.WebRequestMethod requestMethod, string postData, string contentType)
        {
            //Check to make sure we are given a URL
            bool isUrlMissing = string.IsNullOrEmpty(url);
            if (isUrlMissing)
            {
                const string message = "URL of endpoint is missing";
                throw new ArgumentNullException(message);
            }
            // This null check must stay here because the URL builder calls Any on the list without
            // checking it.
            if (parameters == null)
            {
                const string message = "URL parameters collection";
                throw new ArgumentNullException(message);
            }
            var _requestMethod = requestMethod;
            var urlWithParameters = BuildUrlWithParameterQueryString(url, parameters);
            // The enum is cast by numeric value, so both WebRequestMethod enums must keep matching
            // values.
            return base.GetApiWebRequestString((WebRequestMethod)_requestMethod, urlWithParameters, postData, contentType);
        }
        /// <summary>
        /// Sets the base connection's refresh-token properties from the arguments, then calls the
        /// parameterless GetRefreshAccessToken and returns its result. The properties keep these
        /// values afterwards.
        /// </summary>
        public string GetRefreshAccessToken(string refreshTokenRequestUrl,
            string refreshTokenRequestParameters, string accessTokenJsonPath, string refreshToken,
            Enums.WebRequestMethod httpMethod = Enums.WebRequestMethod.Get)
        {
            RefreshTokenRequestUrl = refreshTokenRequestUrl;
            RefreshTokenAccessJsonPath = accessTokenJsonPath;
            RefreshTokenRequestParameters = refreshTokenRequestParameters;
            RefreshToken = refreshToken;
            RefreshTokenHttpRequestMethod = (WebRequestMethod)httpMethod;
            return GetRefreshAccessToken();
        }

        #endregion
        #region OAuth RestConnection Derived Class
        /// <summary>
        /// Converted by numeric value in both directions between this layer's ApiReturnFormat and
        /// the base one.
        /// </summary>
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get
            {
                return (Enums.ApiReturnFormat)base.ApiReturnFormat;
            }
            set
            {
                base.ApiReturnFormat = (ApiReturnFormat)value;
            }
        }
        /// <summary>
        /// The getter returns fresh Header copies, so adding to or changing the returned list does
        /// not alter the base headers; assign a whole list to change them. A null assignment is
        /// ignored and keeps the current headers.
        /// </summary>
        public IList<Header> Headers
        {
            get
            {
                return base.Headers.Select(h => new Header(h.Name, h.Value)).ToList();
            }
            set
            {
                if (value == null)
                {
                    return;
                }
                base.Headers = value.Select(h => new RestRequestHeader(h.Name, h.Value)).ToList();
            }
        }
        /// <summary>
        /// Reads and writes the base TimeoutSeconds, so the value is in seconds.
        /// </summary>
        public int ExecutionTimeout
        {
            get { return base.TimeoutSeconds; }
            set { base.TimeoutSeconds = value; }
        }
        #endregion
        #region public properties
        public DateTime? TokenExpiration { get; set; }
        /// <summary>
        /// Current OAuth API token value
        /// </summary>
        public string AccessToken { get { return base.AccessToken; } set { base.AccessToken = value; } }
        #endregion

        #region IRestConnection Explicit Interface Implementations
        /// <summary>
        /// These explicit members are reached only through an IRestConnection reference and pass
        /// straight to the base connection.
        /// </summary>
        string IRestConnection.LastUrl
        {
            get
            {
                return base.LastUrl;
            }
        }
        IWebProxy IRestConnection.Proxy
        {
            get
            {
                return base.Proxy;
            }
            set
            {
                base.Proxy = value;
            }
        }
        CookieContainer IRestConnection.CookieContainer
        {
            get
            {
                return base.CookieContainer;
            }
            set
            {
                base.CookieContainer = value;
            }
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
