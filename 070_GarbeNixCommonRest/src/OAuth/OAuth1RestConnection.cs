using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// A REST connection that signs every request with OAuth 1.0 (RFC 5849): the Authorization header carries
    /// the consumer key, token, nonce, timestamp and the signature over the method, URL and query parameters.
    /// </summary>
    public class OAuth1RestConnection : RestConnection
    {
        /// <summary>
        /// The signature methods of RFC 5849 section 3.4.
        /// </summary>
        public enum SignatureTypes
        {
            HMACSHA1 = 0,
            PLAINTEXT = 1,
            RSASHA1 = 2
        }

        private const string UnreservedChars = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-_.~";

        private static readonly Random NonceRandom = new Random();

        public string ApiKey { get; set; }

        public string ApiSecret { get; set; }

        public string Token { get; set; }

        public string TokenSecret { get; set; }

        public string Realm { get; set; }

        public string Verifier { get; set; }

        public SignatureTypes SignatureType { get; set; }

        public void SetCredentials(string apiKey, string apiSecret, string token, string tokenSecret, SignatureTypes signatureType)
        {
            ApiKey = apiKey;
            ApiSecret = apiSecret;
            Token = token;
            TokenSecret = tokenSecret;
            SignatureType = signatureType;
        }

        public IList<RestRequestHeader> GetHeaders()
        {
            return Headers;
        }

        public void SetHeaders(IList<RestRequestHeader> headers)
        {
            Headers = headers;
        }

        protected override void SetRequestSettings(WebRequest webRequest)
        {
            if (webRequest == null)
            {
                throw new ArgumentNullException("webRequest");
            }

            webRequest.Headers[HttpRequestHeader.Authorization] = BuildAuthorizationHeader(webRequest.Method, webRequest.RequestUri,
                GenerateTimeStamp(), GenerateNonce());
        }

        /// <summary>
        /// Builds the "OAuth ..." Authorization header value for one request.
        /// </summary>
        public string BuildAuthorizationHeader(string method, Uri url, string timeStamp, string nonce)
        {
            var oauthParameters = GetProtocolParameters(timeStamp, nonce);
            var signature = GenerateSignature(method, url, oauthParameters);

            var parts = new List<string>();
            if (!string.IsNullOrEmpty(Realm))
            {
                parts.Add(string.Format(CultureInfo.InvariantCulture, "realm=\"{0}\"", UrlEncode(Realm)));
            }
            parts.AddRange(oauthParameters.Select(p => string.Format(CultureInfo.InvariantCulture, "{0}=\"{1}\"", p.Key, UrlEncode(p.Value))));
            parts.Add(string.Format(CultureInfo.InvariantCulture, "oauth_signature=\"{0}\"", UrlEncode(signature)));
            return "OAuth " + string.Join(", ", parts.ToArray());
        }

        /// <summary>
        /// Computes the signature of a request (RFC 5849 section 3.4) with the given protocol parameters.
        /// </summary>
        public string GenerateSignature(string method, Uri url, IEnumerable<KeyValuePair<string, string>> oauthParameters)
        {
            var key = UrlEncode(ApiSecret ?? string.Empty) + "&" + UrlEncode(TokenSecret ?? string.Empty);
            switch (SignatureType)
            {
                case SignatureTypes.PLAINTEXT:
                    return key;
                case SignatureTypes.HMACSHA1:
                    var baseString = GetSignatureBaseString(method, url, oauthParameters);
                    using (var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(key)))
                    {
                        return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString)));
                    }
                default:
                    throw new NotSupportedException("The signature type " + SignatureType + " is not supported.");
            }
        }

        /// <summary>
        /// The signature base string of RFC 5849 section 3.4.1: method, base URI and the sorted, encoded
        /// query and protocol parameters.
        /// </summary>
        public static string GetSignatureBaseString(string method, Uri url, IEnumerable<KeyValuePair<string, string>> oauthParameters)
        {
            var parameters = new List<KeyValuePair<string, string>>(oauthParameters);
            var query = url.Query.TrimStart('?');
            foreach (var pair in query.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var index = pair.IndexOf('=');
                var name = index < 0 ? pair : pair.Substring(0, index);
                var value = index < 0 ? string.Empty : pair.Substring(index + 1);
                parameters.Add(new KeyValuePair<string, string>(Uri.UnescapeDataString(name.Replace('+', ' ')),
                    Uri.UnescapeDataString(value.Replace('+', ' '))));
            }

            var normalized = string.Join("&", parameters
                .Select(p => new KeyValuePair<string, string>(UrlEncode(p.Key), UrlEncode(p.Value)))
                .OrderBy(p => p.Key, StringComparer.Ordinal)
                .ThenBy(p => p.Value, StringComparer.Ordinal)
                .Select(p => p.Key + "=" + p.Value)
                .ToArray());

            var baseUri = url.Scheme.ToLowerInvariant() + "://" + url.Host.ToLowerInvariant();
            if (!url.IsDefaultPort)
            {
                baseUri += ":" + url.Port.ToString(CultureInfo.InvariantCulture);
            }
            baseUri += url.AbsolutePath;

            return method.ToUpperInvariant() + "&" + UrlEncode(baseUri) + "&" + UrlEncode(normalized);
        }

        /// <summary>
        /// Percent-encodes a value as RFC 5849 section 3.6 asks (unreserved characters stay, UTF-8 bytes,
        /// upper-case hex).
        /// </summary>
        public static string UrlEncode(string value)
        {
            var result = new StringBuilder();
            foreach (var b in Encoding.UTF8.GetBytes(value ?? string.Empty))
            {
                var c = (char)b;
                if (b < 128 && UnreservedChars.IndexOf(c) >= 0)
                {
                    result.Append(c);
                }
                else
                {
                    result.Append('%').Append(b.ToString("X2", CultureInfo.InvariantCulture));
                }
            }
            return result.ToString();
        }

        private List<KeyValuePair<string, string>> GetProtocolParameters(string timeStamp, string nonce)
        {
            var parameters = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("oauth_consumer_key", ApiKey ?? string.Empty),
                new KeyValuePair<string, string>("oauth_nonce", nonce),
                new KeyValuePair<string, string>("oauth_signature_method", SignatureType == SignatureTypes.PLAINTEXT ? "PLAINTEXT" : "HMAC-SHA1"),
                new KeyValuePair<string, string>("oauth_timestamp", timeStamp)
            };
            if (!string.IsNullOrEmpty(Token))
            {
                parameters.Add(new KeyValuePair<string, string>("oauth_token", Token));
            }
            if (!string.IsNullOrEmpty(Verifier))
            {
                parameters.Add(new KeyValuePair<string, string>("oauth_verifier", Verifier));
            }
            return parameters;
        }

        public static string GenerateTimeStamp()
        {
            var span = DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            return Convert.ToInt64(span.TotalSeconds).ToString(CultureInfo.InvariantCulture);
        }

        public static string GenerateNonce()
        {
            lock (NonceRandom)
            {
                return NonceRandom.Next(123400, 9999999).ToString(CultureInfo.InvariantCulture);
            }
        }
    }
}
