using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web.Script.Serialization;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// Provides a JSON representation of a OAuth 2 token response.
    /// </summary>
    public class TokenResponse
    {
        /// <summary>
        /// The JSON constructor sets token, error and flag. The status constructor sets code,
        /// reason and flag. Whatever a constructor doesn't set stays null, and the status code
        /// stays zero.
        /// </summary>
        private readonly string _accessToken;
        private readonly string _error;
        private readonly HttpStatusCode _statusCode;
        private readonly string _statusReason;
        private readonly bool _isError;

        /// <summary>
        /// Initializes a new instance of the <see cref="TokenResponse"/> class.
        /// </summary>
        /// <param name="raw">The raw JSON response.</param>
        /// <exception cref="System.InvalidOperationException"></exception>
        /// <exception cref="System.ArgumentNullException">raw</exception>
        public TokenResponse(string raw)
        {
            if (raw == null)
            {
                throw new ArgumentNullException("raw");
            }

            try
            {
                // Valid JSON that is not an object leaves values null. Both lookups then return
                // null and IsError is false.
                var values = new JavaScriptSerializer().DeserializeObject(raw) as Dictionary<string, object>;

                _accessToken = GetTokenValue(values, "access_token");
                _error = GetTokenValue(values, "error");
                // IsError depends only on a non-empty "error" field. A reply with neither
                // access_token nor error does not count as an error.
                _isError = !string.IsNullOrEmpty(Error);
            }
            catch (InvalidOperationException ex)
            {
                // Both parse failures are wrapped as InvalidOperationException, so callers catch
                // one type.
                throw new InvalidOperationException("Invalid JSON response", ex);
            }
            catch (ArgumentException ex)
            {
                throw new InvalidOperationException("Invalid JSON response", ex);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TokenResponse"/> class.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="reason">The status reason.</param>
        public TokenResponse(HttpStatusCode statusCode, string reason)
        {
            // Always an error. AccessToken and Error stay null.
            _isError = true;
            _statusCode = statusCode;
            _statusReason = reason;
        }

        /// <summary>
        /// Gets the access token.
        /// </summary>
        /// <value>
        /// The access token.
        /// </value>
        public string AccessToken
        {
            get
            {
                return _accessToken;
            }
        }

        /// <summary>
        /// Gets the error.
        /// </summary>
        /// <value>
        /// The error.
        /// </value>
        public string Error
        {
            get
            {
                return _error;
            }
        }

        /// <summary>
        /// Gets the error reason for HTTP errors.
        /// </summary>
        /// <value>
        /// The error reason.
        /// </value>
        public string HttpErrorReason
        {
            get
            {
                return _statusReason;
            }
        }

        /// <summary>
        /// Gets the HTTP error status code.
        /// </summary>
        /// <value>
        /// The HTTP error status code.
        /// </value>
        public HttpStatusCode HttpErrorStatusCode
        {
            get
            {
                return _statusCode;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this response has an error.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is error; otherwise, <c>false</c>.
        /// </value>
        public bool IsError
        {
            get
            {
                return _isError;
            }
        }

        /// <summary>
        /// Gets the token value.
        /// </summary>
        /// <param name="values">The values.</param>
        /// <param name="tokenKey">The token key.</param>
        /// <returns></returns>
        private static string GetTokenValue(IDictionary<string, object> values, string tokenKey)
        {
            // Keys match without regard to case, and the first match wins. A missing key yields a
            // default pair whose Value is null.
            var value = values == null ? (KeyValuePair<string, object>?)null : values.FirstOrDefault(x => string.Equals(x.Key, tokenKey, StringComparison.OrdinalIgnoreCase));
            // Non-string values are turned into text, so a number 3600 becomes "3600".
            return value == null ? null : value.Value.Value?.ToString();
        }
    }
}
