using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.Common;
using GarbeNix.TaskFactory.ConnectionManagers.AccessToken;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// Defines a REST connection that can use Basic Authentication with the API.
    /// </summary>
    /// <remarks>
    /// Created 07-12-2013
    /// </remarks>
    public class RestConnection : BasicRestConnection, IRestConnection, IRestBasicAuthentication
    {

        /// <summary>
        /// Authenticates the specified end point.
        /// </summary>
        /// <remarks>
        /// Created 03-30-2013
        /// </remarks>
        public virtual string Authenticate(string userName, string password)
        {
            // Returning an empty string here is a valid outcome, not a failure, so callers cannot
            // tell a skipped sign-in from a service that answered with no body.
            if (SkipAuthentication || string.IsNullOrEmpty(RestAuthenticationUrl))
                return string.Empty;

            // The password is substituted only into the URL that is sent; displayUrl keeps the
            // {Password} placeholder so the error messages below never echo it.
            string restAuthenticationUrl = RestAuthenticationUrl.Replace("{UserName}", userName == null ? null : Uri.EscapeDataString(userName)).Replace("{Password}", password == null ? null : Uri.EscapeDataString(password));
            string displayUrl = RestAuthenticationUrl.Replace("{UserName}", userName);
            string response = GetApiWebRequestString(GarbeNix.Common.Rest.WebRequestMethod.Get, restAuthenticationUrl, null, null);

            if (!string.IsNullOrEmpty(response))
            {
                // The raw response is stored before the success check, so it stays available even
                // when the check throws.
                AuthenticationResults = response;

                // The success check runs only when a token is configured; with no token, any
                // non-empty response counts as a successful sign-in.
                if (!string.IsNullOrEmpty(SuccessfulAuthenticationToken) &&
                    !RestAuthenticationSuccessCheck.CheckSuccessfulAuthentication(response, ApiReturnFormat, SuccessfulAuthenticationToken))
                {
                    // The format arguments are out of order on purpose: {2} is the display URL and
                    // {1} is the response text.
                    throw new Exception(string.Format(CultureInfo.InvariantCulture,
                                                      "Could not locate token the Successful Authentication Token '{0}' from the Authentication results. The Url used to authentication was '{2}'. The results were \"{1}\"",
                                                      SuccessfulAuthenticationToken, response, displayUrl));

                }

                return response;
            }

            // An empty response is treated as a failed sign-in rather than being returned to the
            // caller.
            throw new Exception(string.Format(CultureInfo.InvariantCulture, "The Authentication request did not return any data. The Url was '{0}'", displayUrl));
        }

        /// <summary>
        /// Skips the authentication.
        /// </summary>
        /// <value>The skip authentication.</value>
        /// <remarks>
        /// Created 11/18/2014
        /// </remarks>
        public bool SkipAuthentication { get; set; }
      
        /// <summary>
        /// Builds the URL with parameter query string.
        /// </summary>
        /// <remarks>
        /// Created 03-30-2013
        /// </remarks>
        /// <param name="url">The URL.</param>
        /// <param name="parameters">The parameters.</param>
        protected string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (parameters == null)
                throw new ArgumentNullException("parameters");

            // With no parameters, the URL is returned untouched, without a trailing "?".
            if (!parameters.Any())
                return url;

            var queryString = new List<string>();
            foreach (var parameter in parameters)
            {
                // A parameter whose {Name} placeholder appears in the URL is substituted into the
                // path and left out of the query string. Every occurrence of the placeholder is
                // replaced.
                if (url.Contains(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name)))
                {
                    url = url.Replace(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name),
                                      parameter.Value.ToString());
                }
                else
                {
                    // Values are URL-escaped; names must already be safe to place in a query
                    // string.
                    queryString.Add(string.Format(CultureInfo.InvariantCulture, "{0}={1}", parameter.Name,
                                                  Uri.EscapeDataString(Convert.ToString(parameter.Value, CultureInfo.InvariantCulture))));
                }
            }

            if (!url.Contains("?"))
                url += "?";

            var queryStringAppend = string.Join("&", queryString.ToArray());
            if (!string.IsNullOrEmpty(queryStringAppend) && queryString.Count >= 1)
            {
                // The "&" separator is added only when the URL already carries a name=value pair.
                // For example, "x?a=1" plus "b=2" gives "x?a=1&b=2", and "x?" plus "b=2" gives
                // "x?b=2".
                if (!url.Contains("&") && url.Contains("="))
                    queryStringAppend = "&" + queryStringAppend;

                else if (!url.EndsWith("&") && url.Contains("=") && url.Contains("&"))
                    queryStringAppend = "&" + queryStringAppend;
            }

            return url + queryStringAppend;
        }


        /// <summary>
        /// Gets the string from end point.
        /// </summary>
        /// <remarks>
        /// Created 03-30-2013
        /// </remarks>
        /// <param name="url">The URL.</param>
        /// <param name="parameters">The parameters.</param>
        /// <exception cref="System.ArgumentNullException">
        /// url
        /// or
        /// parameters
        /// </exception>
        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            return GetStringFromEndPoint(url, parameters, WebRequestMethod.Get, null, null);
        }

        /// <summary>
        /// Gets the string from end point.
        /// </summary>
        /// <param name="url">The URL.</param>
        /// <param name="parameters">The parameters.</param>
        /// <param name="httpMethod">The HTTP method.</param>
        /// <param name="postData">The post data.</param>
        /// <param name="contentType">Type of the content.</param>
        /// <remarks>
        /// Created 08-26-2013
        /// </remarks>
        public virtual string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters, WebRequestMethod httpMethod, string postData, string contentType)
        {
            if (string.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");
            
            if (parameters == null)
                throw new ArgumentNullException("parameters");
                        
            // Placeholders are filled before the request is sent, so the base class receives the
            // final URL.
            return GetApiWebRequestString((GarbeNix.Common.Rest.WebRequestMethod)httpMethod, BuildUrlWithParameterQueryString(url, parameters), postData, contentType);
        }
      
        /// <summary>
        /// Gets or sets the Authentication URL to use for Authentication.
        /// </summary>
        /// <remarks>
        /// This property value should account for the character replacement variables {UserName} and {Password} which will be replaced during the execution of the
        /// Authenticate method.
        /// 
        /// An example Url value could be 'http://somedomain.example/services/session.json?email={UserName}&password={Password}'
        /// </remarks>
        /// <value>The rest authentication URL.</value>
        /// <remarks>
        /// Created 03-30-2013
        /// </remarks>
        public virtual string RestAuthenticationUrl { get; set; }

        public string AuthenticationResults { get; set; }
        /// <summary>
        /// Gets or sets the successful authentication token used to determine if the authentication was successful.
        /// </summary>
        /// <value>The successful authentication token.</value>
        /// <remarks>
        /// Created 11/16/2011
        /// </remarks>
        public string SuccessfulAuthenticationToken { get; set; }

       /// <summary>
        /// Gets or sets the headers.
        /// </summary>
        /// <value>
        /// The headers.
        /// </value>
        /// <remarks>
        /// Created: 05-12-2016
        /// </remarks>
        public IList<Header> Headers
        {
            get
            {
                // Each read builds a new list of copies, so adding to the returned list does not
                // change the headers that are sent; assign the whole list instead.
                return (from x in base.Headers
                        select new Header(x.Name, x.Value)).ToList();

            }

            set
            {
                // Assigning null is ignored, which leaves the current headers in place rather than
                // clearing them.
                if (value == null)
                    return;

                base.Headers = (from x in value
                                select new RestRequestHeader(x.Name, x.Value)).ToList();
            }
        }

        /// <summary>
        /// Gets or sets the execution timeout.
        /// </summary>
        /// <value>
        /// The execution timeout.
        /// </value>
        public int ExecutionTimeout
        {
            // The timeout is in seconds, the same unit as TimeoutSeconds.
            get { return TimeoutSeconds; }
            set { TimeoutSeconds = value; }
        }
        /// <summary>
        /// Gets the last status.
        /// </summary>
        /// <value> The last status. </value>
        public new int LastStatus
        {
            get { return base.LastStatus; }
        }

        /// <summary>
        /// Gets the last status message.
        /// </summary>
        /// <value> The last status message. </value>
        public new string LastStatusMessage
        {
            get { return base.LastStatusMessage; }
        }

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

       
        /// <summary>
        /// Gets or sets the Api Return format
        /// </summary>
        /// <value>
        /// The Api Return format
        /// </value>
        /// <remarks>
        /// Created 06-27-2016
        /// </remarks>
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return _apiReturnFormat; }
            set { _apiReturnFormat = value; }
        }
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;
    }
}
