/*
 * Adds Marketo token handling to the general REST connection: Authenticate fetches an access token
 * with client credentials and keeps it in a field, and every later request appends that token as
 * an access_token query parameter. Authenticate must therefore succeed before
 * GetStringFromEndPoint or PostDataToEndPoint, which throw when no token is held. Requests go
 * through the base class's URL building and web request helpers, and authentication failures
 * reported in the JSON reply are raised as exceptions.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Newtonsoft.Json.Linq;
using GarbeNix.Common;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    public class MarketoConnection : RestConnection.RestConnection,ICanPostData
    {
        /// <summary>
        /// Empty until Authenticate reads a token; every request method tests it for emptiness
        /// before doing anything else.
        /// </summary>
        private string _accessToken = string.Empty;
        private const string AccessTokenError = "600";

        /// <summary>
        /// Appends the token to the very list the caller passed, so that list holds an access_token
        /// entry after the call, then lets the base class build the URL. This method hides the base
        /// one rather than overriding it, so only calls made from this class add the token.
        /// </summary>
        private string BuildUrlWithParameterQueryString(string url, IList<EndpointParameterWithValue> parameters)
        {
            parameters.Add(new EndpointParameterWithValue("access_token", _accessToken));
            return base.BuildUrlWithParameterQueryString(url, parameters);
        }

        public override string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            // The token check comes first, so a connection that never authenticated throws this
            // general exception even when url or parameters are null.
            if (string.IsNullOrEmpty(_accessToken)) throw new Exception("The access token is not set. Please check your credentials.");
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            if (parameters == null) throw new ArgumentNullException("parameters");
            // Always a GET with no body and a JSON content type.
            return GetApiWebRequestString(Common.Rest.WebRequestMethod.Get, BuildUrlWithParameterQueryString(url, parameters), null, "application/json");
        }

        public override string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters, Enums.WebRequestMethod httpMethod, string postData, string contentType)
        {
            if (string.IsNullOrEmpty(_accessToken)) throw new Exception("The access token is not set. Please check your credentials.");
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            if (parameters == null) throw new ArgumentNullException("parameters");
            // Method, body and content type come from the caller; only the URL gains the token.
            return GetApiWebRequestString(httpMethod, BuildUrlWithParameterQueryString(url, parameters), postData, contentType);
        }

        public override string Authenticate(string clientToken, string clientSecret)
        {
            //https://developers.marketo.com/REST_API/Authentication/Getting_an_Access_Token/
            // Define parameters and build query string
            string url = string.Format(CultureInfo.InvariantCulture, "{0}/oauth/token?grant_type=client_credentials&client_id={1}&client_secret={2}", RestAuthenticationUrl, clientToken, clientSecret);
            // Client id and secret are inserted into the query string as given, and the reply body
            // is read as JSON text.
            string result = GetApiWebRequestString(Common.Rest.WebRequestMethod.Get, url, string.Empty, "application/json");

            // An empty reply sets no token and is returned as is, so later requests fail the token
            // check.
            if (!string.IsNullOrEmpty(result))
            {
                JObject resultObject = JObject.Parse(result);
                // A reply without a "success" field counts as a token reply, unless it carries an
                // "error" key. Otherwise only the first entry in "errors" is used.
                if (resultObject["success"] == null && resultObject["error"] != null)
                    throw new Exception((resultObject["error_description"] ?? resultObject["error"]).ToString());

                if (resultObject["success"] == null)
                {
                    // Replaces any token read by an earlier call.
                    _accessToken = resultObject["access_token"].ToString();
                }
                else
                {
                    string errorCode = resultObject["errors"][0]["code"].ToString();
                    string errorMessage = resultObject["errors"][0]["message"].ToString();
                    // Only this one error code gets the identity URL message; any other code
                    // throws its own message unchanged.
                    if (errorCode == AccessTokenError)
                    {
                        throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not authenticate. The error message '{0}' indicates you've supplied the wrong identity url.", errorMessage));
                    }
                    throw new Exception(errorMessage);
                }
            }
            
            // On success the raw JSON reply is returned, not the token itself.
            return result;
        }
        
        public override string RestAuthenticationUrl { get; set; }

        public string PostDataToEndPoint(Enums.WebRequestMethod requestMethod, string endPoint, string dataToPost)
        {
            if (string.IsNullOrEmpty(_accessToken)) throw new Exception("You must authenticate before calling PostDataToEndPoint");
            if (string.IsNullOrEmpty(endPoint)) throw new ArgumentNullException("endPoint");
            if (dataToPost == null) throw new ArgumentNullException("dataToPost");
            // An empty parameter list is passed, so the final URL is the endpoint plus only the
            // access_token pair.
            return GetApiWebRequestString(requestMethod, BuildUrlWithParameterQueryString(endPoint, new List<EndpointParameterWithValue>()), dataToPost, "application/json");
        }    
    }
}
