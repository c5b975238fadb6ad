using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Net;
using System.Text;
using GarbeNix.Common.Helper;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// A client for obtaining OAuth JSON Web Tokens (JWT) from an STS provider.
    /// </summary>
    public class TokenClient
    {
        /// <summary>
        /// Set once in the constructor. Address and client id are never null or empty; the secret
        /// may be either.
        /// </summary>
        private readonly string _address;
        private readonly string _clientId;
        private readonly string _clientSecret;

        /// <summary>
        /// Initializes a new instance of the <see cref="TokenClient"/> class.
        /// </summary>
        /// <param name="address">The account services token address.</param>
        /// <param name="clientId">The client identifier.</param>
        /// <param name="clientSecret">The client secret name.</param>
        /// <exception cref="System.ArgumentNullException">
        /// address
        /// or
        /// clientId
        /// </exception>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by HttpClient")]
        public TokenClient(string address, string clientId, string clientSecret)
        {
            // Empty strings are rejected like null, and both throw ArgumentNullException.
            if (string.IsNullOrEmpty(address))
            {
                throw new ArgumentNullException("address");
            }

            if (string.IsNullOrEmpty(clientId))
            {
                throw new ArgumentNullException("clientId");
            }

            _address = address;
            _clientId = clientId;
            // A null secret is formatted as an empty string, so the credentials become
            // "clientId:".
            _clientSecret = clientSecret;
        }

        /// <summary>
        /// Requests the resource owner password asynchronous.
        /// </summary>
        /// <param name="userName">Name of the user.</param>
        /// <param name="password">The password.</param>
        /// <param name="scope">The scope.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Usage", "CA2234:PassSystemUriObjectsInsteadOfStrings", Justification = "Retains compatibility with IdentityModel library")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception types not always known")]
        public TokenResponse RequestResourceOwnerPasswordAsync(string userName, string password, string scope)
        {
            // Null or empty values are still sent, as "key=" with nothing after it.
            var nameValueCollection = new Dictionary<string, string>
            {
                { "grant_type", "password" },
                { "username", userName },
                { "password", password },
                { "scope", scope }
            };

            // Every failure is returned as a TokenResponse with InternalServerError and the
            // unwound messages. This includes network errors, HTTP error statuses and bad JSON, so
            // callers get a result instead of an exception.
            try
            {
                // Create a request using a URL that can receive a post.
                var request = (HttpWebRequest)WebRequest.Create(_address);
                request.Method = "POST";
                request.Headers.Clear();
                // HTTP Basic client credentials. For example, id "app" and secret "s3" give
                // "app:s3", which encodes to "YXBwOnMz".
                request.Headers.Add(HttpRequestHeader.Authorization, "Basic " + MakeBase64EncodedClientCredentials(_clientId, _clientSecret));
                request.Accept = "application/json";

                var content = GetContentByteArray(nameValueCollection);
                // The body must be fully written and the stream closed before GetResponse sends
                // the request.
                var stream = request.GetRequestStream();
                stream.Write(content, 0, content.Length);
                stream.Close();

                // A non-success status throws WebException here. It is handled by the catch below,
                // so its body is not parsed.
                var response = request.GetResponse();
                using (var responseStream = response.GetResponseStream())
                {
                    if (responseStream != null)
                    {
                        using (var sr = new StreamReader(responseStream, Encoding.UTF8))
                        {
                            // The reply is decoded as UTF-8 whatever charset the server names.
                            return new TokenResponse(sr.ReadToEnd());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                return new TokenResponse(HttpStatusCode.InternalServerError, ExceptionHelper.GetUnwoundMessages(ex));
            }

            // Reached only when the response has no stream.
            return new TokenResponse(HttpStatusCode.InternalServerError, "Empty response");
        }

        /// <summary>
        /// Escapes the data string.
        /// </summary>
        /// <param name="stringToEscape">The string to escape.</param>
        /// <returns></returns>
        private static string EscapeDataString(string stringToEscape)
        {
            // Uri.EscapeDataString turns a space into %20, and form encoding wants '+'. For
            // example, "a b&c" becomes "a+b%26c". Null or empty input gives an empty string.
            return !string.IsNullOrEmpty(stringToEscape) ? Uri.EscapeDataString(stringToEscape).Replace("%20", "+") : string.Empty;
        }

        /// <summary>
        /// Makes the base64 encoded client credentials.
        /// </summary>
        /// <param name="clientCredentialName">Name of the client credential.</param>
        /// <param name="clientCredentialValue">The client credential value.</param>
        /// <returns></returns>
        private static string MakeBase64EncodedClientCredentials(string clientCredentialName, string clientCredentialValue)
        {
            // Invariant culture keeps the "id:secret" text the same on every machine.
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(
                string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}:{1}", clientCredentialName, clientCredentialValue)));
        }

        /// <summary>
        /// Gets the content byte array.
        /// </summary>
        /// <param name="nameValueCollection">The name value collection.</param>
        /// <returns></returns>
        private static byte[] GetContentByteArray(IEnumerable<KeyValuePair<string, string>> nameValueCollection)
        {
            var formUrlEncodedString = new StringBuilder();

            foreach (var keyValuePair in nameValueCollection)
            {
                // The '&' goes only between pairs. For example, grant_type=password and username
                // "a b" give "grant_type=password&username=a+b". An empty collection gives a
                // zero-length array.
                if (formUrlEncodedString.Length > 0)
                {
                    formUrlEncodedString.Append('&');
                }

                // Keys are escaped too, so every part of each pair is form-encoded.
                formUrlEncodedString.Append(EscapeDataString(keyValuePair.Key)).Append('=').Append(EscapeDataString(keyValuePair.Value));
            }

            return Encoding.UTF8.GetBytes(formUrlEncodedString.ToString());
        }
    }
}
