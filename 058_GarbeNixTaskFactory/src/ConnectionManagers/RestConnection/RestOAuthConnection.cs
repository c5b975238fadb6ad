/*
 * Adapts an OAuth1 REST connection base class to the IRestConnection interface. A request first
 * has its URL built from endpoint parameters, then is handed to the base's GetApiWebRequestString.
 * Headers are converted between the interface's Header type and the base's RestRequestHeader on
 * every get and set. Proxy, timeout, cookies and last-status values pass straight through to the
 * base members.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestOAuthConnection : OAuth1RestConnection, IRestConnection
    {
        private Enums.ApiReturnFormat apiReturnFormat = Enums.ApiReturnFormat.Json;

        public RestOAuthConnection()
        {

        }

        /// <summary>
        /// Builds the request URL. A parameter whose name appears as "{Name}" in the url fills that
        /// placeholder in place. Every other parameter is appended as Name=Value, and the pairs are
        /// joined with "&amp;". Pair values are URL-escaped;
        /// placeholders take the value as given.
        /// </summary>
        private static string GetParameterString(string url, IList<EndpointParameterWithValue> parameters)
        {
            // An empty list returns the url unchanged, with no "?" added; a null list would throw
            // here, which is why the public overload rejects null first.
            if (!parameters.Any())
                return url;

            var parametersList = new List<string>();

            foreach (var parameter in parameters)
            {
                // Replace fills every occurrence of the placeholder. A null Value throws here,
                // while a null pair value below becomes an empty string through Convert.ToString.
                if (url.Contains(string.Format("{{{0}}}", parameter.Name)))
                    url = url.Replace(string.Format("{{{0}}}", parameter.Name), parameter.Value.ToString());
                else
                    parametersList.Add(string.Format("{0}={1}", parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value))));
            }

            if (!url.Contains("?"))
                url = url + "?";

            var result = String.Join("&", parametersList.ToArray());

            if (!string.IsNullOrEmpty(result))
            {
                // The "?" added above means this inner check always holds: "a?x=1" plus q=3 gives
                // "a?x=1&q=3".
                if (parametersList.Count > 0 && !url.Contains(@"&"))
                {
                    if (url.Contains("?"))
                    {
                        result = "&" + result;
                    }
                }
                // A URL that already holds several pairs is joined with "&" too, unless it ends
                // in one: "a?x=1&y=2" plus q=3 gives "a?x=1&y=2&q=3".
                else if (parametersList.Count > 0 && !url.EndsWith(@"&"))
                {
                    result = "&" + result;
                }
            }

            return url + result;
        }


        public string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            // Shorthand for a GET with no body and no content type.
            return GetStringFromEndPoint(url, parameters, Enums.WebRequestMethod.Get, null, null);
        }

        public string GetStringFromEndPoint(string url,  IList<EndpointParameterWithValue> parameters, Enums.WebRequestMethod requestMethod, string postData, string contentType)
        {
            if (string.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");

            if (parameters == null)
                throw new ArgumentNullException("parameters");

            // The enum cast maps by underlying number, so both WebRequestMethod enums must list
            // their members with the same values.
            return this.GetApiWebRequestString((WebRequestMethod)requestMethod, GetParameterString(url, parameters), postData, contentType);
        }

        public Enums.ApiReturnFormat ApiReturnFormat
        {
            get { return this.apiReturnFormat; }
            set { this.apiReturnFormat = value; }
        }

        public System.Net.IWebProxy Proxy { get { return base.Proxy; } set { base.Proxy = value; } }

        public IList<Header> Headers
        {
            // Builds a new list on each read, so changing the returned list has no effect until it
            // is assigned back.
            get { return this.GetHeaders().Select(m => new Header { Name = m.Name, Value = m.Value }).ToList(); }
            set
            {
                // Assigning null is ignored and the current headers stay.
                if (value == null)
                    return;

                this.SetHeaders(value.Select(h => new RestRequestHeader { Name = h.Name, Value = h.Value }).ToList());
            }
        }

        public int ExecutionTimeout { get { return this.TimeoutSeconds; } set { this.TimeoutSeconds = value; } }

        string IRestConnection.LastUrl { get { return base.LastUrl; } }

        System.Net.CookieContainer IRestConnection.CookieContainer { get { return base.CookieContainer; } set { base.CookieContainer = value; } }

        int IRestConnection.LastStatus { get { return base.LastStatus; } }

        string IRestConnection.LastStatusMessage { get { return base.LastStatusMessage; } }
                                                                         

    }
}
