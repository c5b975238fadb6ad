using System;
using System.IO;
using System.Net;
using System.Text;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
    /// <summary>
    /// Base of the social network connections: keeps the credentials and sends OAuth 1.0 signed requests
    /// (the signature of OAuth1RestConnection, RFC 5849 HMAC-SHA1).
    /// </summary>
    public abstract class OAuthBase
    {
        public string AuthenticationUri { get; set; }

        public string ApiKey { get; protected set; }

        public string ApiSecret { get; protected set; }

        public string Token { get; protected set; }

        public string TokenSecret { get; protected set; }

        public IWebProxy Proxy { get; set; }

        public void SetCredentials(string apiKey, string apiSecret, string token, string tokenSecret)
        {
            ApiKey = apiKey;
            ApiSecret = apiSecret;
            Token = token;
            TokenSecret = tokenSecret;
        }

        protected string GetApiWebRequestString(Enums.WebRequestMethod method, string url, string postData)
        {
            using (var reader = GetApiWebRequestStream(method, url, postData))
            {
                return reader.ReadToEnd();
            }
        }

        protected StreamReader GetApiWebRequestStream(Enums.WebRequestMethod method, string url, string postData)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method.ToString().ToUpperInvariant();
            if (Proxy != null)
            {
                request.Proxy = Proxy;
            }

            var signer = new OAuth1RestConnection();
            signer.SetCredentials(ApiKey, ApiSecret, Token, TokenSecret, OAuth1RestConnection.SignatureTypes.HMACSHA1);
            request.Headers[HttpRequestHeader.Authorization] = signer.BuildAuthorizationHeader(request.Method, request.RequestUri,
                OAuth1RestConnection.GenerateTimeStamp(), OAuth1RestConnection.GenerateNonce());

            if (!string.IsNullOrEmpty(postData))
            {
                var bytes = Encoding.UTF8.GetBytes(postData);
                request.ContentType = "application/x-www-form-urlencoded";
                request.ContentLength = bytes.Length;
                using (var stream = request.GetRequestStream())
                {
                    stream.Write(bytes, 0, bytes.Length);
                }
            }

            return new StreamReader(request.GetResponse().GetResponseStream());
        }

        protected static string WebResponseGet(HttpWebRequest request)
        {
            using (var response = request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
