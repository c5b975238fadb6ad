using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.AccessToken;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
   
    public class RestOAuth2Connection : OAuth2RestConnection, IRestConnection
    {
        /// <summary>
        /// Builds the URL with parameter query string.
        /// </summary>
        /// <remarks>
        /// Created 03-30-2013
        /// </remarks>
        /// <param name="url">The URL.</param>
        /// <param name="parameters">The parameters.</param>
        static string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            // Unlike the basic connection, this method has no null check of its own; the public
            // callers check parameters before calling it.
            if (!parameters.Any()) 
              return url;

            var queryString = new List<string>();
            foreach (var parameter in parameters)
            {
                if (url.Contains(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name)))
                {
                    // Every occurrence of the {Name} placeholder is replaced, and that parameter
                    // is left out of the query string.
                    url = url.Replace(string.Format(CultureInfo.InvariantCulture, "{{{0}}}", parameter.Name), parameter.Value.ToString());
                }
                else
                {
                    queryString.Add(string.Format(CultureInfo.InvariantCulture, "{0}={1}", parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value, CultureInfo.InvariantCulture))));
                }
            }

            // A "?" is appended even when every parameter went into the path.
            if (!url.Contains("?"))
              url += "?";

            var queryStringAppend = string.Join("&", queryString.ToArray());
            // The "&" separator is added when the URL has a name=value pair and does not end in
            // "?" or "&". For example, "x?a=1&c=3" plus "b=2" gives "x?a=1&c=3&b=2".
            if (!string.IsNullOrEmpty(queryStringAppend) && queryString.Count > 0 && !url.EndsWith("?") && !url.EndsWith("&") && url.Contains("="))
              queryStringAppend = "&" + queryStringAppend;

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
        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            return GetStringFromEndPoint(url, parameters, WebRequestMethod.Get, null, null);
        }

        /// <summary>
        /// Gets the string from end point.
        /// </summary>
        /// <param name="url">The URL.</param>
        /// <param name="parameters">The parameters.</param>
        /// <param name="requestMethod">The HTTP method.</param>
        /// <param name="postData">The post data.</param>
        /// <param name="contentType">Type of the content.</param>
        /// <remarks>
        /// Created 08-26-2013
        /// </remarks>
        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters, WebRequestMethod requestMethod, string postData, string contentType)
        {
            if (string.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");

            if (parameters == null)
                throw new ArgumentNullException("parameters");

            var queryUrl = BuildUrlWithParameterQueryString(url, parameters);

            return GetApiWebRequestString((GarbeNix.Common.Rest.WebRequestMethod)requestMethod, queryUrl, postData, contentType);
        }

        /// <summary>
        /// Get a new Access token using the RefreshToken
        /// </summary>
        /// <param name="refreshTokenRequestUrl">The refresh token Request URL</param>
        /// <param name="refreshTokenRequestParameters">The refresh token request Parameters.</param>
        /// <param name="accessTokenJsonPath">The access token JSON path.</param>
        /// <param name="refreshToken">The refresh token.</param>
        /// <param name="httpMethod">The HTTP method.</param>
        public string GetRefreshAccessToken(string refreshTokenRequestUrl, string refreshTokenRequestParameters, string accessTokenJsonPath, string refreshToken, WebRequestMethod httpMethod = WebRequestMethod.Get)
        {
            // The arguments are stored on the base properties before the parameterless overload
            // runs, which reads them; they remain set on the connection afterwards.
            RefreshTokenRequestUrl = refreshTokenRequestUrl;
            RefreshTokenAccessJsonPath = accessTokenJsonPath;
            RefreshTokenRequestParameters = refreshTokenRequestParameters;
            RefreshToken = refreshToken;
            RefreshTokenHttpRequestMethod = (GarbeNix.Common.Rest.WebRequestMethod)httpMethod;

            return GetRefreshAccessToken();
        }

        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return base.ApiReturnFormat; }
            set { base.ApiReturnFormat = value; }
        }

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
                // Each read returns a new list of copies, so changes made to it are not sent.
                return (from x in base.Headers
                        select new Header(x.Name, x.Value)).ToList();
              
            }

            set
            {
                // A null assignment is ignored and keeps the existing headers.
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
            get { return TimeoutSeconds; }
            set { TimeoutSeconds = value; }
        }
     
       /// <summary>
       /// This value is only held here; nothing in this class reads or updates it.
       /// </summary>
       public DateTime? TokenExpiration { get; set; }

       public string AccessToken
        {
            get { return base.AccessToken; }
            set {  base.AccessToken = value; }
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

      int IRestConnection.LastStatus
      {
        get { return base.LastStatus; }
      }

      string IRestConnection.LastStatusMessage
      {
        get { return base.LastStatusMessage;}
      }
    }
}
