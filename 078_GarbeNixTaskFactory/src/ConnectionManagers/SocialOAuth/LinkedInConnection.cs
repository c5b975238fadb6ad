/*
 * Calls the LinkedIn API through the inherited OAuthBase request helpers. Authenticate requires
 * all four credentials and stores them. It then GETs the current-profile endpoint and returns the
 * reply as reformatted JSON. The string and stream endpoint methods share one URL builder. That
 * builder always asks for JSON, fills placeholders and records the final URL in LastUrl.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
	public class LinkedInConnection : OAuthBase, ISocialConnection
	{
		public LinkedInConnection()
		{
			AuthenticationUri = "https://api.linkedin.com/v1/people/~";
		}

		public string Authenticate(string apiKey, string apiSecret, string token, string tokenSecret)
		{
			if(String.IsNullOrEmpty(apiKey)) { throw new ArgumentNullException("apiKey"); }
			if(String.IsNullOrEmpty(apiSecret)) { throw new ArgumentNullException("apiSecret"); }
			if(String.IsNullOrEmpty(token)) { throw new ArgumentNullException("token"); }
			// Unlike the Facebook connection, the token secret is required.
			if(String.IsNullOrEmpty(tokenSecret)) { throw new ArgumentNullException("tokenSecret"); }
			
			SetCredentials(apiKey, apiSecret, token, tokenSecret);

			// With an empty parameter list the URL becomes ".../people/~?format=json".
			return JObject.Parse(GetApiWebRequestString(Enums.WebRequestMethod.Get, BuildUrlWithParameterQueryString(AuthenticationUri,new List<SocialEndpointParameterWithValue>()), null)).ToString();
		}

		public string LastUrl
		{
			get; private set;
		}

		/// <summary>
		/// Example: ".../people/{id}" with id=abc and count=10 gives
		/// ".../people/abc?format=json&amp;count=10".
		/// </summary>
		private string BuildUrlWithParameterQueryString(string url, IList<SocialEndpointParameterWithValue> parameters)
		{
			// JSON always from LinkedIn
			if (!url.Contains("?"))
			{
				url += "?";
			}
			else
			{
				url += "&";
			}
			url += "format=json";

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

			var query = String.Join("&", queryStringParams.ToArray());
			// The url always ends with "format=json" here, so any extra parameters need a
			// leading "&" separator.
			if(!String.IsNullOrEmpty(query))
			{
				query = "&" + query;
			}

			LastUrl = url + query;

			return url + query;
		}
		
		public string GetStringFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters)
		{
			if (String.IsNullOrEmpty(url)) { throw new ArgumentNullException("url"); }
			if (parameters == null) { throw new ArgumentNullException("parameters"); }

			return GetApiWebRequestString(Enums.WebRequestMethod.Get,BuildUrlWithParameterQueryString(url, parameters), null);
		}

		/// <summary>
		/// Builds the URL the same way as GetStringFromEndPoint but returns the reply as a reader
		/// instead of a string.
		/// </summary>
		public StreamReader GetStreamFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters)
		{
			if (String.IsNullOrEmpty(url)) { throw new ArgumentNullException("url"); }
			if (parameters == null) { throw new ArgumentNullException("parameters"); }

			return GetApiWebRequestStream(Enums.WebRequestMethod.Get, BuildUrlWithParameterQueryString(url, parameters), null);
		}  
	}
}
