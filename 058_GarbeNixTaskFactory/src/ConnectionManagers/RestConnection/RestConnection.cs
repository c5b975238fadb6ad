using GarbeNix.Common.Rest;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Threading.Tasks;

using Microsoft.SqlServer.Dts.Runtime;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Xml.Serialization;
using System.Xml.XPath;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// RestConnection class provides HTTP Methods to get, post, put, and delete data
    /// to an API based source such as Microsoft Dynamics CRM, Salesforce, etc.
    /// </summary>
    public class RestConnection : BasicRestConnection, IRestConnection, IRestBasicAuthentication
    {
        #region constructors
        /// <summary>
        /// Basic constructor
        /// </summary>
        public RestConnection()
        {
        }
        #endregion
        #region public methods
        /// <summary>
        /// Returns an empty string when authentication is skipped or no authentication URL is set;
        /// otherwise it posts to the URL and returns the reply body.
        /// </summary>
        public virtual string Authenticate(string userName, string password)
        {
            if (SkipAuthentication || string.IsNullOrEmpty(RestAuthenticationUrl))
            {
                return string.Empty;
            }

            // The credentials are URL-escaped, so "a b" becomes "a%20b"; a null credential becomes
            // an empty value.
            var url = RestAuthenticationUrl
                .Replace("{UserName}", Uri.EscapeDataString(userName ?? string.Empty))
                .Replace("{Password}", Uri.EscapeDataString(password ?? string.Empty));
            var authenticationResults = GetApiWebRequestString(
                Enums.WebRequestMethod.Post, url, null, null);

            if (!string.IsNullOrEmpty(authenticationResults))
            {
                // The raw reply is stored before the token check, so it stays available even when
                // the check throws.
                AuthenticationResults = authenticationResults;
                if (!string.IsNullOrEmpty(SuccessfulAuthenticationToken))
                {
                    // Without a SuccessfulAuthenticationToken, any non-empty reply is taken as a
                    // successful login.
                    if (!RestAuthenticationSuccessCheck.CheckSuccessfulAuthentication(authenticationResults,
                        ApiReturnFormat, SuccessfulAuthenticationToken))
                    {
                        throw new Exception(
                            string.Format(CultureInfo.InvariantCulture,
                                "Authentication was not successful, returned message '{1}' did not contain the token '{0}' from API point '{2}'", 
                                SuccessfulAuthenticationToken,
                                authenticationResults,
                                RestAuthenticationUrl));

                    }
                }
                return authenticationResults;
            }
            // An empty or null reply is treated as a failed connection.
            throw new Exception(String.Format(CultureInfo.InvariantCulture, "Could not connect to the endpont via {0}", RestAuthenticationUrl));
        }

        #endregion
        #region protected methods
        protected string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("URL parameters collection");
            }
            //Nothing to do
            if (!parameters.Any())
            {
                return url;
            }
            var queryStringParameters = new List<string>();
            foreach (var p in parameters)
            {
                if (url.Contains(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", p.Name)))
                {
                    // Value must not be null here, or ToString throws.
                    url = url.Replace(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", p.Name), p.Value.ToString());

                }
                else
                {
                    queryStringParameters.Add(
                        string.Format(CultureInfo.InvariantCulture, "{0}={1}", p.Name, Uri.EscapeDataString(Convert.ToString(p.Value, CultureInfo.InvariantCulture))));
                }
            }
            // A "?" is added even when there are no leftover pairs, so a URL whose parameters were
            // all placeholders ends with "?".
            if (!url.Contains("?"))
            {
                url += "?";
            }
            var allParamsAsString = string.Join("&", queryStringParameters.ToArray());
            if (!string.IsNullOrEmpty(allParamsAsString))
            {
                // Leftover pairs are joined to the URL with "&" when it already has "?" and either
                // no "&" or an "&" that is not at the end. A URL already ending in "&" gets the
                // pairs appended directly.
                if (queryStringParameters.Count >= 1)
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
                        if (url.Contains("?"))
                        {
                            if (url.Contains("&"))
                            {
                                allParamsAsString = "&" + allParamsAsString;
                            }
                        }
                    }
                }
            }
            return url + allParamsAsString;
        }

        /// <summary>
        /// Sends a request with the connection managers' method enum (same values as the Common.Rest one).
        /// </summary>
        protected string GetApiWebRequestString(Enums.WebRequestMethod method, string url, string postData, string contentType)
        {
            return base.GetApiWebRequestString((WebRequestMethod)method, url, postData, contentType);
        }

        #endregion
        #region overrides
        /// <summary>
        /// GetStringFromEndPoint method to get data from endpoint as string
        /// 
        /// This method always uses the default HTTP method of GET
        /// </summary>
        /// <param name="url">Fully qualified URL of API endpoint</param>
        /// <param name="parameters">Parameters to pass with the endpoint call</param>
        /// <returns></returns>
        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            return GetStringFromEndPoint(url, parameters, Enums.WebRequestMethod.Get /* match of default */, null, null);
        }

        /// <summary>
        /// Performs an HTTP operation on an API endpoint returning
        /// the results as a string.  This is the core method of this class
        /// that takes care of the common logic of all requests.
        /// </summary>
        /// <param name="url">Fully qualified URL of API endpoint</param>
        /// <param name="parameters">Parameters to pass with the endpoint call</param>
        /// <param name="httpMethod">HTTP operation to be performed</param>
        /// <param name="postData">Optional: Data to be sent if HTTP operation is a POST</param>
        /// <param name="contentType">Optional: Required if HTTP operation is a POST</param>
        /// <returns>String containing results of call</returns>
        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters,
            Enums.WebRequestMethod httpMethod, string postData, string contentType)
        {
            //Check to make sure we are given a URL
            bool isUrlMissing = string.IsNullOrEmpty(url);
            if (isUrlMissing == true)
            {
                const string message = "URL of endpoint is missing";
                throw new ArgumentNullException(message);
            }
            if (parameters == null)
            {
                const string message = "URL parameters collection";
                throw new ArgumentNullException(message);
            }
            var requestMethod = httpMethod;
            // A null URL or parameter list is rejected above, so the builder always gets both.
            var urlWithParameters = BuildUrlWithParameterQueryString(url, parameters);
            return GetApiWebRequestString(requestMethod, urlWithParameters, postData, contentType);
        }

        #endregion
        #region Public Properties
        public virtual string RestAuthenticationUrl { get; set; }
        public string AuthenticationResults { get; set; }
        public string SuccessfulAuthenticationToken { get; set; }
        /// <summary>
        /// If set to true, authentication won't take place in the RestConnection.
        /// </summary>
        /// <remarks>This was potentially introduced to ensure the REST Authentication Task
        /// can be the only way Authentication works.</remarks>
        public bool SkipAuthentication { get; set; }

        #endregion
        #region IRestConnection interface implementations
        public IList<Header> Headers
        {
            get
            {
                // Both accessors copy the headers, so editing the returned list or its items does
                // not change the connection; assign the whole list to update it.
                return base.Headers.Select(h => new Header(h.Name, h.Value)).ToList();
            }
            set
            {
                // Assigning null leaves the current headers unchanged.
                if (value == null)
                {
                    return;
                }
                base.Headers = value.Select(h => new RestRequestHeader(h.Name, h.Value)).ToList();
            }
        }
        public int ExecutionTimeout
        {
            get { return base.TimeoutSeconds; }
            set { base.TimeoutSeconds = value; }
        }
        public int LastStatus
        {
            get { return base.LastStatus; }
        }
        public string LastStatusMessage
        {
            get { return base.LastStatusMessage; }
        }
        public Enums.ApiReturnFormat ApiReturnFormat { get; set; } = Enums.ApiReturnFormat.Json;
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
        #endregion
    }
    public class RestConnectionBase
    {

    }

}
