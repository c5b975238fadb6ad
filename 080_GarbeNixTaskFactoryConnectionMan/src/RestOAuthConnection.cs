using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.AccessToken;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestOAuthConnection : OAuth1RestConnection, IRestConnection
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
            // Parameters must not be null; only the public callers check this.
            if (!parameters.Any()) 
              return url;

            var queryString = new List<string>();
            foreach (var parameter in parameters)
            {
              // Unlike the other connections, this formatting uses the current culture, so numeric
              // or date values may render differently between machines.
              if ( url.Contains(string.Format("{{{0}}}", parameter.Name)) )
              {
                url = url.Replace(string.Format("{{{0}}}", parameter.Name), parameter.Value.ToString());
              }
              else
              {
                queryString.Add(string.Format("{0}={1}", parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value))));
              }
            }

            // A "?" is always present after this step, even when no query pairs follow.
            if (!url.Contains("?"))
              url += "?";

            var queryStringAppend = string.Join("&", queryString.ToArray());
            // A separator is added when the URL holds "=" and does not end in "?" or "&", so a URL
            // that already has several pairs is joined with "&" too.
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
        /// Gets or sets the Api Return format
        /// </summary>
        /// <value>
        /// The Api Return format
        /// </value>
        /// <remarks>
        /// Created 06-27-2016
        /// </remarks>
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;
        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return _apiReturnFormat; }
            set { _apiReturnFormat = value; }
        }

      /// <summary>
      /// Gets or sets the proxy.
      /// </summary>
      /// <value>The proxy.</value>
      public IWebProxy Proxy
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
          // Reads return copies, so edits to the returned list are lost.
          return (from x in base.Headers
                  select new Header(x.Name, x.Value)).ToList();

        }

        set
        {
          // A null assignment is ignored and keeps the current headers.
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

      string IRestConnection.LastUrl
      {
        get { return base.LastUrl; }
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
