using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using GarbeNix.Common;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestOAuthConnection : OAuth1RestConnection, IRestConnection
    {
        /// <summary>
        /// Same rules as the OAuth 2 connection: {Name} placeholders are filled in place, other
        /// parameters become Name=Value pairs, and a "?" is always added when missing. Pair values are
        /// URL-escaped; placeholders take the value as given.
        /// </summary>
        private static string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            if (!parameters.Any())
                return url;

            //Build the query pieces first
            var queryPieces = new List<string>();

            foreach (var parameter in parameters)
            {
                if (url.Contains(string.Format("{{{0}}}", parameter.Name)))
                {
                    url = url.Replace(string.Format("{{{0}}}", parameter.Name), parameter.Value.ToString());
                }
                else
                {
                    queryPieces.Add(string.Format("{0}={1}", parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value))));
                }
            }

            if (!url.Contains("?"))
                url += "?";

            var qs = string.Join("&", queryPieces.ToArray());

            // Joins new pairs to existing pairs: "api?a=1" plus b=2 gives "api?a=1&b=2".
            if (!string.IsNullOrEmpty(qs) && queryPieces.Count > 0 && !url.EndsWith("?") && !url.EndsWith("&") && url.Contains("="))
                qs = "&" + qs;

            return url + qs;
        }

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
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            if (parameters == null) throw new ArgumentNullException("parameters");
            return GetApiWebRequestString(requestMethod, BuildUrlWithParameterQueryString(url, parameters), postData, contentType);
        }

        /// <summary>
        /// This value hides the base property and is passed on to it when set. Code that holds the object
        /// as the base type sees the base value.
        /// </summary>
        private Enums.ApiReturnFormat _apiReturnFormat = Enums.ApiReturnFormat.Json;

        public new Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return _apiReturnFormat; }
            set { _apiReturnFormat = value; base.ApiReturnFormat = value; }
        }

        /// <summary>
        /// This public property also serves IRestConnection.Proxy, so the explicit region below has
        /// no Proxy entry.
        /// </summary>
        public new IWebProxy Proxy
        {
            get { return base.Proxy; }
            set { base.Proxy = value; }
        }

        public new IList<Header> Headers
        {
            // The getter returns copies, so changes to the returned list are lost unless it is
            // assigned back.
            get { return base.Headers.Select(x => new Header(x.Name, x.Value)).ToList(); }
            set
            {
                // Assigning null is ignored and keeps the current headers.
                if (value == null) return;
                base.Headers = value.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList();
            }
        }

        public new int ExecutionTimeout
        {
            get { return TimeoutSeconds; }
            set { TimeoutSeconds = value; }
        }

        #region IRestConnection Implementation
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
            get { return base.LastStatusMessage; }
        }
        #endregion

    }
}
