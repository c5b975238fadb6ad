using System;
using System.Collections.Generic;
using System.Globalization;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.Marketo
{
    /// <summary>
    /// Every public call here except Authenticate throws until Authenticate has stored a token, so
    /// a connection must be authenticated before any read or post.
    /// </summary>
    public class MarketoConnection : RestConnection.RestConnection, ICanPostData
    {
        /// <summary>
        /// This constant is not referenced anywhere in this class.
        /// </summary>
        const string LastExecutionTimeLock = "600";
        string _restApiUrl;
        /// <summary>
        /// Starts empty so the token guards can tell a connection that has never authenticated from
        /// one that has.
        /// </summary>
        string _authToken = string.Empty;

        public MarketoConnection()
        { }

        /// <summary>
        /// adds the authentication token to the parameters and builds the url with the query string
        /// </summary>
        /// <param name="url">
        /// url address for the rest endpoint
        /// </param>
        /// <param name="parameters">
        /// list of parameters which include if the call is a get, put, post, delete
        /// the parameter list should be AccessTokenParameterList list
        /// </param>
        /// <returns>the url with the authentication token and the parameters</returns>
        string GetUrlWithAuthTokenAndParamters(string url, IList<EndpointParameterWithValue> parameters)
        {
            // The token goes into the caller's own list, so the list passed in gains an
            // access_token entry on every call. The query string is then built from that list.
            parameters.Add(new EndpointParameterWithValue("access_token", _authToken));
            return BuildUrlWithParameterQueryString(url, parameters);
        }

        /// <inheritdoc />
        /// <summary>
        /// this rest call will get the information from a rest endpoint url passed it with the
        /// a specified method type i.e. get, post, delte and what content type (applicaiton/json)
        /// </summary>
        /// <remarks>
        /// we do not check for null output here because it is up to the caller of the rest service 
        /// if you get a empty string from this then it is up to the developer to interpret the response.
        /// </remarks>
        /// <param name="url">
        /// url address for the rest endpoint
        /// </param>
        /// <param name="parameters">
        /// list of parameters which include if the call is a get, put, post, delete
        /// the parameter list should be AccessTokenParameterList list
        /// </param>
        public override string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters)
        {
            // The token is checked before the arguments, so an unauthenticated call reports the
            // missing token even when url or parameters are also missing.
            if (string.IsNullOrEmpty(_authToken))
                throw new Exception("UnAthenticated: Please use authentication methold prior to calling rest");

            if (string.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");

            if (parameters == null)
                throw new ArgumentNullException("parameters");

            // Reads always go out as GET with a JSON content type and no body.
            return
                GetApiWebRequestString(WebRequestMethod.Get, GetUrlWithAuthTokenAndParamters(url, parameters),
                                       null,
                                       EndpointContentType.ApplicationJson);
        }

        /// <inheritdoc />
        /// <summary>
        /// this rest call will get the information from a rest endpoint url passed it with the
        /// a specified method type i.e. get, post, delte and what content type (applicaiton/json)
        /// </summary>
        /// <remarks>
        /// we do not check for null output here because it is up to the caller of the rest service 
        /// if you get a empty string from this then it is up to the developer to interpret the response.
        /// </remarks>
        /// <param name="url">
        /// url address for the rest endpoint
        /// </param>
        /// <param name="parameters">
        /// list of parameters which include if the call is a get, put, post, delete
        /// the parameter list should be AccessTokenParameterList list
        /// </param>
        /// <param name="httpMethod">the type of http method to use</param>
        /// <param name="postData">files to post_data to the rest call</param>
        /// <param name="contentType">the content type can be i.e. application/json</param>
        public override string GetStringFromEndPoint(string url,
                                                         IList<EndpointParameterWithValue> parameters,
                                                         Enums.WebRequestMethod httpMethod,
                                                         string postData,
                                                         string contentType)
        {
            // This overload uses the same guard order as the GET overload: token first, then url,
            // then parameters.
            if (string.IsNullOrEmpty(_authToken))
                throw new Exception("UnAthenticated: Please use authentication methold prior to calling rest");

            if (string.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");

            if (parameters == null)
                throw new ArgumentNullException("parameters");

            // The method, body and content type all come from the caller. Only the token is added
            // here.
            return GetApiWebRequestString(httpMethod,
                                          GetUrlWithAuthTokenAndParamters(url, parameters),
                                          postData,
                                          contentType);
        }

        /// <inheritdoc />
        /// <summary>
        /// this begins the communication with the rest servide by authentication with for an authentication token
        /// so the rest calls can be made with this token included.
        /// </summary>
        /// <remarks>
        /// we do not check for null output here because it is up to the caller of the rest service 
        /// if you get a null or empty string from this then it is up to the developer to interpret 
        /// the reason for the reponse.
        /// </remarks>
        /// <param name="clientToken">the clientToken to authenticate</param>
        /// <param name="clientSecret">the clientSecret use to authenticate with</param>
        public override string Authenticate(string clientToken, string clientSecret)
        {
            // The client id and secret go into the query string unescaped, so a value containing
            // '&' or '=' would split into extra parameters. The base url comes from
            // RestAuthenticationUrl, which must be set before this call.
            var authUrl = string.Format(CultureInfo.InvariantCulture,
                                        "{0}/identity/oauth/token?grant_type=client_credentials&client_id={1}&client_secret={2}",
                                        RestAuthenticationUrl,
                                        clientToken,
                                        clientSecret);

            var result = GetApiWebRequestString(WebRequestMethod.Get,
                                                authUrl,
                                                string.Empty,
                                                EndpointContentType.ApplicationJson);

            // An empty or null response leaves the token unset and is returned unchanged, so later
            // calls still fail the token guard.
            if (!string.IsNullOrEmpty(result))
            {
                var data = JObject.Parse(result);

                // The presence of an "error" key decides success. Its details are read from the
                // first entry of an "errors" array, or from "error_description" when there is none.
                if (data["error"] == null)
                {
                    // This replaces any earlier token, so authenticating again switches every
                    // later call to the new token.
                    _authToken = data["access_token"].ToString();
                }
                else
                {
                    if (data["errors"] == null)
                        throw new Exception((data["error_description"] ?? data["error"]).ToString());

                    var errorMsg = data["errors"][0]["code"].ToString();
                    var message = data["errors"][0]["message"].ToString();

                    // Code 601 gets its own message pointing at the account identifier. Every
                    // other error code rethrows the service message as it stands.
                    if (errorMsg == "601")
                    {
                        throw new Exception(string.Format(CultureInfo.InvariantCulture,
                                                          "Connection Error: {0} your munchkinId may not be correct",
                                                          message));
                    }
                    throw new Exception(message);
                }
            }
            // The raw JSON is returned even on success, so callers can read other fields of the
            // token response.
            return result;
        }

        /// <inheritdoc />
        /// <summary>
        /// the base url of the rest api used to request the authtoken
        /// </summary>
        /// <remarks>
        /// this is just a helper property
        /// </remarks>
        public override string RestAuthenticationUrl
        {
            get { return _restApiUrl; }
            set { _restApiUrl = value; }
        }

        /// <summary>
        /// writes the data back to the endpoint through HTTP POST, Put
        /// </summary>
        /// <param name="requestMethod"> HTTP POST, PUT</param>
        /// <param name="endPoint"> URL of where to post the data</param>
        /// <param name="dataToPost">Data to Post</param>
        /// <returns>Results from the post, this can be used as part of the auto async system</returns>
        public string PostDataToEndPoint(Enums.WebRequestMethod requestMethod,
                                         string endPoint,
                                         string dataToPost)
        {
            // Posting uses the same token-first guard as the read calls.
            if (string.IsNullOrEmpty(_authToken))
                throw new Exception("UnAthenticated: Please use authentication methold prior to calling rest");

            if (string.IsNullOrEmpty(endPoint))
                throw new ArgumentNullException("endPoint");

            // An empty string is accepted as a body. Only null is refused.
            if (dataToPost == null)
                throw new ArgumentNullException("dataToPost");
            // A fresh empty list is passed, so the url carries only the access token.
            return GetApiWebRequestString(requestMethod,
                                          GetUrlWithAuthTokenAndParamters(endPoint,
                                                                          new List<EndpointParameterWithValue>()),
                                          dataToPost,
                                          EndpointContentType.ApplicationJson);
        }
    }
}
