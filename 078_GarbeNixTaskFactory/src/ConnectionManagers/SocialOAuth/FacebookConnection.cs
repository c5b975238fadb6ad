/*
 * Reads Facebook Graph data over HTTP GET on top of the inherited OAuthBase credentials.
 * Authenticate checks an access token against the debug_token endpoint after storing the
 * credentials, and returns the user id. GetStringFromEndPoint adds the stored Token as
 * access_token. It then fills placeholders into the URL, records it in LastUrl, sends the request
 * and returns the reply as reformatted JSON. TurnCodeIntoToken separately exchanges an
 * authorization code for an access token.
 */
using System;
using System.Net;
using System.Collections.Specialized;
using Newtonsoft.Json.Linq;
using System.Web;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
	public class FacebookConnection : OAuthBase, ISocialConnection, ICodeToToken
	{
		private const string CallbackUri = "https://www.facebook.com/connect/login_success.html";

		public FacebookConnection()
		{
			// {0} is the token under test. {1}|{2} joins the key and secret with a pipe to form
			// the access_token of the request.
			AuthenticationUri = "https://graph.facebook.com/debug_token?input_token={0}&access_token={1}|{2}";
		}

		/// <summary>
		/// tokenSecret may be empty here. It is still passed on to SetCredentials.
		/// </summary>
		public string Authenticate(string apiKey, string apiSecret, string token, string tokenSecret)
		{
			if(String.IsNullOrEmpty(apiKey)) { throw new ArgumentNullException("apiKey"); }
			if(String.IsNullOrEmpty(apiSecret)) { throw new ArgumentNullException("apiSecret"); }
			if(String.IsNullOrEmpty(token)) { throw new ArgumentNullException("token"); }

			SetCredentials(apiKey, apiSecret, token, tokenSecret);

			// Token, ApiKey and ApiSecret are read back from the inherited properties after
			// SetCredentials, not from the arguments.
			var request = WebRequest.Create(String.Format(AuthenticationUri, Token, ApiKey, ApiSecret)) as HttpWebRequest;
			request.Method = "GET";
			request.Credentials = CredentialCache.DefaultCredentials;

			JObject jsonObj = JObject.Parse(WebResponseGet(request));
			JToken facebookToken = jsonObj.SelectToken("data");
			JToken userToken = facebookToken.SelectToken("user_id");
			JToken errorToken = facebookToken.SelectToken("error");

			if (userToken != null)
			{
				return userToken.ToString();
			}
			else
			{
				if (errorToken != null)
				{
					// There are a lot of reasons an access token could be invalid
					// Facebook just goes throw an httpexception if the token passed is invalid so we need to check the error and throw an exception
					JToken messageToken = errorToken.SelectToken("message");
					throw new Exception(String.Format("Could not authenticate access token from facebook. Error was '{0}'. Full error with codes: {1}", messageToken, errorToken));
				}

				// Reached when the data object has neither user_id nor error, so the whole JSON
				// reply goes into the message.
				throw new Exception(String.Format("Could not authenticate access token from facebook. Full error message was '{0}'.", jsonObj));
			}
		}

		public string LastUrl
		{
			get; private set;
		}

		/// <summary>
		/// Placeholders such as "{id}" are replaced in place, and the other parameters become query
		/// pairs. For example, ".../{id}/feed" with id=42 and limit=5 gives ".../42/feed?limit=5".
		/// </summary>
		private string BuildUrlWithParameterQueryString(string url, IList<SocialEndpointParameterWithValue> parameters, bool addToken = false)
		{
			var queryStringParams = new List<string>();
			foreach (var parameter in parameters)
			{
				if (url.Contains(String.Format("{{{0}}}", parameter.Name)))
				{
					url = url.Replace(String.Format("{{{0}}}", parameter.Name), parameter.Value.ToString());
				}
				else
				{
					queryStringParams.Add(String.Format("{0}={1}", parameter.Name, parameter.Value));
				}
			}

			// A URL that already has "?" gets no second one.
			if (!url.Contains("?")) { url += "?"; }

			var query = String.Join("&", queryStringParams.ToArray());
			// Prefixes "&" only when the url already carries a pair with no "&", such as "x?a=1",
			// and at least one new pair follows.
			if(!String.IsNullOrEmpty(query) && !url.Contains("&") && url.Contains("="))
			{
				query = "&" + query;
			}

			LastUrl = url + query;

			return url + query;
		}

		/// <summary>
		/// Parsing and calling ToString re-indents the JSON. A reply that is not a JSON object
		/// makes JObject.Parse throw.
		/// </summary>
		private String GetApiWebRequestString(string url, IList<SocialEndpointParameterWithValue> parameters)
		{
			var httpWebRequest =  WebRequest.Create(BuildUrlWithParameterQueryString(url,parameters,true)) as HttpWebRequest;
			httpWebRequest.Method = "GET";
			httpWebRequest.Credentials = CredentialCache.DefaultCredentials;

            // The default proxy of the request is kept unless the inherited Proxy is set.
            if (Proxy != null)
		    {
                httpWebRequest.Proxy = Proxy;
		    }

			return  JObject.Parse(WebResponseGet(httpWebRequest)).ToString();
		}

		public string GetStringFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters)
		{
			if (String.IsNullOrEmpty(url)) { throw new ArgumentNullException("url"); }
			if (parameters == null) { throw new ArgumentNullException("parameters"); }

			// This adds to the caller's list. Reusing one list adds another access_token pair on
			// each call, and a fixed-size list cannot take the addition.
			parameters.Add(new SocialEndpointParameterWithValue("access_token", Token));

			return GetApiWebRequestString(url, parameters);
		}

		/// <summary>
		/// Uses the passed key and secret, not the stored credentials. An empty reply returns
		/// String.Empty rather than throwing.
		/// </summary>
		public string TurnCodeIntoToken(string code, string apiKey, string apiSecret)
		{
			var url = String.Format("https://graph.facebook.com/oauth/access_token?client_id={0}&redirect_uri={1}&client_secret={2}&code={3}", apiKey, CallbackUri, apiSecret, code);
			var request = WebRequest.Create(url) as HttpWebRequest;
			request.Method = "GET";
			request.Credentials = CredentialCache.DefaultCredentials;

            if (Proxy != null)
            {
                request.Proxy = Proxy;
            }

			var stringValue = WebResponseGet(request);

			if(String.IsNullOrEmpty(stringValue)) { return String.Empty; }

			// A reply such as "access_token=abc&expires=5183999" is parsed as a query string, so
			// "abc" is returned.
			NameValueCollection returnParameters = HttpUtility.ParseQueryString(stringValue);

			foreach (string key in returnParameters)
			{
				if (key == "access_token")
				{
					// If the key repeats, the first value wins.
					return returnParameters.GetValues(key)[0];
				}
			}

			throw new Exception(String.Format("Could not find access_token. Returned value was {0}", stringValue));
		}
	}
}
