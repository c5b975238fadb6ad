/*
 * Implements a social connection for Twitter on top of OAuthBase; every request goes out as a GET
 * through the base class helpers. Authenticate is the only method here that stores credentials,
 * via SetCredentials. The endpoint methods substitute parameters into placeholders in the URL or
 * append them as a query string. They record the final URL in LastUrl and return the response
 * either as a string or as a reader.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
    /// <summary>
    /// Class for working with the Twitter API using OAuth authentication
    /// </summary>
    public class TwitterConnection : OAuthBase, ISocialConnection
    {
        #region Private Variables

        private string _LastUrl;

        #endregion

        #region ISocialConnection Implementation

        /// <summary>
        /// Default URI; SocialOAuthConnectionManager replaces it before authenticating.
        /// </summary>
        public TwitterConnection()
        {
            this.AuthenticationUri = Properties.Resources.TwitterUrl;
        }

        /// <summary>
        /// Each of the four values must be non-empty, or ArgumentNullException is thrown before any
        /// request is made. The response to the GET on AuthenticationUri must parse as a JSON
        /// object, and its re-serialized text is returned.
        /// </summary>
        public string Authenticate(string apiKey, string apiSecret, string token, string tokenSecret)
        {
            if (String.IsNullOrEmpty(apiKey))
            {
                throw new ArgumentNullException(Properties.Resources.ExceptionApiKeyRequired);
            }

            if (String.IsNullOrEmpty(apiSecret))
            {
                throw new ArgumentNullException(Properties.Resources.ExceptionApiSecretRequired);
            }

            if (String.IsNullOrEmpty(token))
            {
                throw new ArgumentNullException(Properties.Resources.ExceptionTokenRequired);
            }

            if (String.IsNullOrEmpty(tokenSecret))
            {
                throw new ArgumentNullException(Properties.Resources.ExceptionTokenSecretRequired);
            }

            this.SetCredentials(apiKey, apiSecret, token, tokenSecret);
            var absoluteAuthUri = this.AuthenticationUri;

            var response = this.GetApiWebRequestString(Enums.WebRequestMethod.Get, absoluteAuthUri, null);
            var respObject = JObject.Parse(response);

            return respObject.ToString();
        }

        /// <summary>
        /// Last url used by the connection manager.
        /// </summary>
        public String LastUrl
        {
            get { return _LastUrl; }
            private set { _LastUrl = value; }
        }


        /// <summary>
        /// Combines the url passed in with the parameters to produce a url
        /// that points to a spcific endpoint.
        /// </summary>
        private string GetUrlFromEndpoint(string url, IList<SocialEndpointParameterWithValue> parameters)
        {
            // With an empty list the URL is returned unchanged and LastUrl keeps its previous
            // value.
            if (!parameters.Any())
            {
                return url;
            }

            var addedParameters = new List<string>();
            foreach (var parameter in parameters)
            {
                // If the placeholder built from TwitterParameterLookup and the parameter name
                // appears in the URL, every occurrence is replaced with the escaped value.
                // Otherwise the parameter is queued as a query pair, where Convert.ToString turns
                // a null value into an empty string.
                if (url.Contains(String.Format(Properties.Resources.TwitterParameterLookup, parameter.Name)))
                {
                    url = url.Replace(String.Format(Properties.Resources.TwitterParameterLookup, parameter.Name), Uri.EscapeDataString(parameter.Value.ToString()));
                }
                else
                {
                    addedParameters.Add(String.Format(Properties.Resources.TwitterParameterAdd, parameter.Name, Uri.EscapeDataString(Convert.ToString(parameter.Value))));
                }
            }

            // A '?' is appended whenever the URL has none, even when every parameter was consumed
            // by a placeholder and nothing follows it.
            if (!url.Contains('?'))
            {
                url += '?';
            }

            // Example: URL u has no '?' and two unmatched parameters a and b. It becomes u?, and
            // the result is u? followed by a, the TwitterParameterAnd separator, then b.
            var addedParametersString = String.Join(Properties.Resources.TwitterParameterAnd, addedParameters.ToArray());
            if (!String.IsNullOrEmpty(addedParametersString))
            {
                // Unless the URL already ends with '?' or a separator, a separator is put in
                // front of the joined list.
                if (!url.EndsWith("?") && !url.EndsWith(Properties.Resources.TwitterParameterAnd))
                {
                    addedParametersString = Properties.Resources.TwitterParameterAnd + addedParametersString;
                }
            }

            // LastUrl holds the full URL, including any appended query.
            LastUrl = url + addedParametersString;
            return url + addedParametersString;
        }

        /// <summary>
        /// Both arguments are required; a null parameter list throws with the same message as a
        /// missing URL. An empty list is allowed and requests the URL exactly as given.
        /// </summary>
        public string GetStringFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters)
        {
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException(Properties.Resources.InputUrlRequired);
            }

            if (parameters == null)
            {
                throw new ArgumentNullException(Properties.Resources.InputUrlRequired);
            }

            var response = this.GetApiWebRequestString(Enums.WebRequestMethod.Get, GetUrlFromEndpoint(url, parameters), null);

            return response;
        }

        /// <summary>
        /// Same checks and URL building as GetStringFromEndPoint, but the body is returned as a
        /// reader. Nothing here disposes it, so that is left to the caller.
        /// </summary>
        public StreamReader GetStreamFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters)
        {
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException(Properties.Resources.InputUrlRequired);
            }

            if (parameters == null)
            {
                throw new ArgumentNullException(Properties.Resources.InputUrlRequired);
            }

            var response = this.GetApiWebRequestStream(Enums.WebRequestMethod.Get, GetUrlFromEndpoint(url, parameters), null);

            return response;
        }

        #endregion
    }
}
