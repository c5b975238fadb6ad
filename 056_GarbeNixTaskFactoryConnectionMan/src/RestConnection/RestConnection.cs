/*
 * A REST connection that adds endpoint URL building, optional token-checked authentication and
 * wrapper properties over BasicRestConnection. Endpoint calls build the URL by filling {Name}
 * placeholders in the path and appending the remaining parameters as an escaped query string, then
 * pass it to the inherited request method. Authenticate fills {UserName} and {Password} into
 * RestAuthenticationUrl and issues a GET. It stores the body and, when
 * SuccessfulAuthenticationToken is set, checks the body for that token according to
 * ApiReturnFormat. Headers converts between Header and the base RestRequestHeader list on every
 * access.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestConnection : BasicRestConnection, IRestConnection, IRestBasicAuthentication
    {
        /// <summary>
        /// Defaults to Json, which decides whether Authenticate reads the success token as a JSON
        /// path or an XPath.
        /// </summary>
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;

        #region IRestConnection Members

        /// <summary>Gets or sets whether or not the RestConnection should skip the authentication phase.</summary>
        public bool SkipAuthentication { get; set; }

        /// <summary>
        /// Placeholders get the raw value without escaping, while other parameters are escaped and
        /// joined with &amp;. Example: url "api/{id}" with id=5 and q="a b" gives "api/5?q=a%20b".
        /// </summary>
        protected string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            if (!parameters.Any())
            {
                // An empty list returns the URL untouched, so no ? is added.
                return url;
            }
            
            List<string> queryStringParamsList = new List<string>();
            
            foreach (EndpointParameterWithValue parameter in parameters)
            {
                if (url.Contains($"{{{parameter.Name}}}"))
                {
                    // Value.ToString throws on a null value here, while the query branch turns
                    // null into an empty string through Convert.ToString.
                    url = url.Replace($"{{{parameter.Name}}}", parameter.Value.ToString());
                }
                else
                {
                    queryStringParamsList.Add(string.Format(CultureInfo.InvariantCulture, "{0}={1}", parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value, CultureInfo.InvariantCulture))));
                }
            }

            if (!url.Contains("?"))
            {
                // The ? is added even when every parameter filled a placeholder, which leaves a
                // trailing ? with an empty query.
                url += "?";
            }

            string queryString = String.Join("&", queryStringParamsList.ToArray());
            if (!string.IsNullOrEmpty(queryString) && queryStringParamsList.Count >= 1)
            {
                // For a URL that already has a query, such as "x?a=1", the new pairs get a leading
                // &, giving "x?a=1&b=2". A URL that already ends in & is left as is.
                if (!url.Contains("&") && url.Contains("="))
                {
                    queryString = "&" + queryString;
                }
                else if (!url.EndsWith("&") && url.Contains("=") && url.Contains("&"))
                {
                    queryString = "&" + queryString;
                }
            }

            return url + queryString;
        }

        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            // Shorthand for a GET with no body and no content type.
            return GetStringFromEndPoint(url, parameters, Enums.WebRequestMethod.Get, null, null);
        }

        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters, Enums.WebRequestMethod httpMethod,string postData, string contentType)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // An empty url throws ArgumentNullException before any URL building or request.
            return GetApiWebRequestString(httpMethod, BuildUrlWithParameterQueryString(url, parameters), postData, contentType);
        }

        public virtual string RestAuthenticationUrl { get; set; }
        public string AuthenticationResults { get; set; }
        public string SuccessfulAuthenticationToken { get; set; }

        /// <summary>Authenticates  a connection with a user and password.</summary>
        /// <param name="userName">The user name to use when connecting.</param>
        /// <param name="password">The password to use when credentialing the request.</param>
        /// <returns>A string containing the response from the Url.</returns>
        /// <remarks>This methods will not return a string if authentication fails.</remarks>
        public virtual string Authenticate(string userName, string password)
        {
            // When authentication is skipped or there is no authentication URL, the method returns
            // an empty string and sends no request.
            if (SkipAuthentication || string.IsNullOrEmpty(this.RestAuthenticationUrl))
            {
                return string.Empty;   
            }

            string url = this.RestAuthenticationUrl;
            // The credentials are URL-escaped for the request. displayUrl keeps the user name raw,
            // masks the password and is used only in error messages.
            url = url.Replace("{UserName}", userName == null ? null : Uri.EscapeDataString(userName)).Replace("{Password}", password == null ? null : Uri.EscapeDataString(password));
            string displayUrl = this.RestAuthenticationUrl.Replace("{UserName}", userName).Replace("{Password}", "*****");
            string results = base.GetApiWebRequestString(WebRequestMethod.Get, url);
            
            if (!string.IsNullOrEmpty(results))
            {
                // Set before the token check, so it still holds the body when the check then
                // throws.
                AuthenticationResults = results;

                //Only need to check for the successful connection with token if the property is filled in
                if (!string.IsNullOrEmpty(SuccessfulAuthenticationToken))
                {
                    // A format other than Json or Xml makes this call throw.
                    if (!RestAuthenticationSuccessCheck.CheckSuccessfulAuthentication(results, this.ApiReturnFormat, SuccessfulAuthenticationToken))
                    {
                        throw new Exception($"Could not locate token the Successful Authentication Token '{SuccessfulAuthenticationToken}' from the Authentication results. The Url used to authentication was '{displayUrl}'. The results were \"{results}\"");
                    }
                }
                return results;
            }

            // A null or empty body counts as failed authentication.
            throw new Exception($"The Authentication request did not return any data. The Url was '{displayUrl}'");

        }

        #endregion

        #region BasicRestRequest Overrides

        /// <summary>Oauth Web Request Headers for the connection</summary>
        public new IList<Header> Headers {
            // Each read returns a new list of new Header copies, so changes to the returned list
            // do not reach the connection; assign the property instead.
            get { return base.Headers.Select(x => new Header(x.Name,x.Value)).ToList();}
            // Assigning null is ignored and keeps the existing headers.
            set { if (value == null) { return; } base.Headers = value.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList(); }
        }

        #endregion


        #region BasicRestRequest Missing Properties

        /// <summary>Gets or sets the timeout for the web request.</summary>
        public int ExecutionTimeout
        {
            // Maps onto the base TimeoutSeconds, so the value is in seconds.
            get { return base.TimeoutSeconds; }
            set { base.TimeoutSeconds = value; }
        }

        /// <summary>Gets the <see cref = "HttpStatusCode">HttpStatusCode (Int32)</see>. Status of the last web response.</summary>
        public int LastStatus
        {
            get { return base.LastStatus; }
        }

        /// <summary>Gets the last HttpStatusCode (<see cref = "HttpStatusCode">HttpStatusCode</see>) as a string.</summary>
        public string LastStatusMessage
        {
            get { return base.LastStatusMessage; }
        }
        #endregion

        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get
            {
                return _apiReturnFormat;
            }
            set
            {
                _apiReturnFormat = value;
            }
        }

        #region Interface Member Implementions
        /// <summary>
        /// Explicit implementations expose the base LastUrl and Proxy only through IRestConnection.
        /// </summary>
        string IRestConnection.LastUrl
        {
            get { return base.LastUrl; }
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
        #endregion
    }
}
