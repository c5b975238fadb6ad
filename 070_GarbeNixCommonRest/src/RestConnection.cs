using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.IO;
using System.Text;
using System.Xml.XPath;
using GarbeNix.Common.Wrappers;
using AuthorizationScheme = GarbeNix.Common.Wrappers.AuthorizationScheme;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// Provides a class that establishes a connection to a web api that returns XML or JSON.
    /// </summary>
    public abstract class RestConnection : IRestConnection
    {
        /// <summary>
        /// Keeps PreConnect to one call per connection instance, across all requests.
        /// </summary>
        private bool _preConnectCalled;

        /// <summary>
        /// Used to set the HTTP Request parameters on request for data via the GET Verb or action for updated the web api.
        /// </summary>
        /// <param name="webRequest">The <see cref="WebRequest"/> to set properties of.</param>
        protected abstract void SetRequestSettings(WebRequest webRequest);

        /// <summary>
        /// Gets the proxy to use when connecting to the web service.
        /// </summary>
        public IWebProxy Proxy { get; set; }

        /// <summary>
        /// Gets the last URL that the connection manager connected to.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings")]

        public string LastUrl { get; private set; }

        /// <summary>
        /// Gets/Sets the hostname for the Proxy.
        /// </summary>
        public string ProxyHost { get; set; }

        /// <summary>
        /// Gets/Sets the username for the proxy connection.
        /// </summary>
        public string ProxyUserName { get; set; }

        /// <summary>
        /// Gets/Sets the domain for the proxy connection.
        /// </summary>
        public string ProxyDomain { get; set; }

        /// <summary>
        /// Gets/Sets the password for the proxy connection.
        /// </summary>
        public string ProxyPassword { get; set; }

        /// <summary>
        /// Gets/Sets the port to use for connecting to the proxy connection.
        /// </summary>
        public int ProxyPort { get; set; }

        /// <summary>
        /// Gets the last HTTP status of the request.
        /// </summary>
        public int LastStatus { get; private set; }

        /// <summary>
        /// Gets the last HTTP Status message.
        /// </summary>
        public string LastStatusMessage { get; private set; }

        /// <summary>
        ///     Gets or Sets AuthorizationScheme for the proxy.
        /// </summary>
        /// <value>
        /// <see cref="GarbeNix.Common.Wrappers.AuthorizationScheme" />.
        /// </value>
        public AuthorizationScheme ProxyAuthenticationScheme { get; set; }

        /// <summary>
        /// Gets/Sets the headers to be included in the web requests.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public IList<RestRequestHeader> Headers { get; set; } = new List<RestRequestHeader>();

        /// <summary>
        /// Gets/Sets the cookies to be included in the web requests.
        /// </summary>
        public CookieContainer CookieContainer { get; set; } = new CookieContainer();

        /// <summary>
        /// Gets/Sets the amount of time to wait, in seconds, on the HTTP request to come back before timing out.
        /// </summary>
        public int TimeoutSeconds { get; set; } = -1;

        /// <summary>
        /// Gets or Sets the security protocol to be used on the HTTP Request.
        /// </summary>
        public RestSecurityProtocolType SecurityProtocol { get; set; }

        /// <summary>
        /// Gets the response from a web (http/https) request.
        /// </summary>
        /// <param name="method">The verb for the request.</param>
        /// <param name="url">The url to connect to.</param>
        /// <param name="postData">The data to post with the request.</param>
        /// <param name="contentType">The content type of the web request.</param>
        /// <param name="headers">Additional headers to include on the web request.</param>
        /// <returns>The string results from the web request.</returns>
        public string GetApiWebRequestString(WebRequestMethod method, string url, string postData, string contentType, IList<RestRequestHeader> headers)
        {
            StreamReader reader = null;

            try
            {
                reader = GetApiWebRequestStream(method, url, postData, contentType, headers);

                // The whole body is read into memory; the finally block closes the reader and,
                // with it, the response stream.
                return reader.ReadToEnd();
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
            }
        }

        /// <summary>
        /// Gets the response from a web (http/https) request.
        /// </summary>
        /// <param name="method">The verb for the request.</param>
        /// <param name="url">The url to connect to.</param>
        /// <param name="postData">The data to post with the request.</param>
        /// <param name="contentType">The content type of the web request.</param>
        /// <returns>The string results from the web request.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        public string GetApiWebRequestString(WebRequestMethod method, string url, string postData, string contentType)
        {
            // ReSharper disable once IntroduceOptionalParameters.Global
            return GetApiWebRequestString(method, url, postData, contentType, null);
        }

        /// <summary>
        /// Gets the response from a web (http/https) request.
        /// </summary>
        /// <param name="method">The verb for the request.</param>
        /// <param name="url">The url to connect to.</param>
        /// <param name="postData">The data to post with the request.</param>
        /// <param name="contentType">The content type of the web request.</param>
        /// <param name="headers">Additional headers to include on the web request.</param>
        /// <returns>The string results from the web request.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "HttpWebRequest", Justification = "Is correct.")]
        private StreamReader GetApiWebRequestStream(WebRequestMethod method, string url, string postData, string contentType, IList<RestRequestHeader> headers)
        {
            // Recorded before anything can fail, so it names the attempted URL even when the
            // request throws.
            LastUrl = url;

            //Pre-connect callback for anything that needs to be checked before we do the actual connection.
            DoPreConnect();

            // new Uri throws a UriFormatException on a malformed url before the check below runs.
            RequestWrapper webRequest = new RequestWrapper(new Uri(url));

            if (webRequest == null)
            {
                throw new WebException(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Could not create an instance of HttpWebRequest with url '{0}'. Please check if the url is valid.", url));
            }

            // The enum name is upper-cased to form the verb, for example Post becomes "POST".
            webRequest.Method = method.ToString().ToUpperInvariant();

            // Set again after the headers are applied, so that SetRequestSettings in a subclass
            // cannot leave a different timeout.
            webRequest.Timeout = TimeoutSeconds > 0 ? TimeoutSeconds * 1000 : -1;

            if (!string.IsNullOrEmpty(contentType))
            {
                webRequest.ContentType = contentType;
            }

            //Make sure the headers aren't null because we don't want to have to do a null check all over the place.
            if (headers == null)
            {
                headers = new List<RestRequestHeader>();
            }

            if (Headers == null)
            {
                Headers = new List<RestRequestHeader>();
            }

            //add a user-agent header if it isn't there already
            if ((Headers.All(x => x.Name != "User-Agent")) && (headers.All(x => x.Name != "User-Agent")))
            {
                // This adds to the connection's own Headers list, so it persists and is sent on
                // later requests too.
                Headers.Add(new RestRequestHeader("User-Agent", "GarbeNix - Rest Connection"));
            }

            //add in the cookies that the connection instance stores.
            webRequest.CookiesContainer = CookieContainer;

            //Allows you to set all the properties specific to the verb you want to use.
            SetRequestSettings(webRequest);

            //Add the headers from the REST connection
            AddHeadersToWebRequest(webRequest, Headers);          

            //add the data specific headers that the user passes in
            AddHeadersToWebRequest(webRequest, headers);

            webRequest.Timeout = TimeoutSeconds > 0 ? TimeoutSeconds * 1000 : -1;
            // PreAuthenticate is set after the subclass settings, so it is always true whatever
            // SetRequestSettings chose.
            webRequest.PreAuthenticate = true;

            if (!string.IsNullOrEmpty(ProxyHost) || Proxy != null)
            {
                webRequest.ProxyAuthenticationScheme = ProxyAuthenticationScheme;
                // An explicit Proxy takes precedence; otherwise one is built from ProxyHost and
                // ProxyPort.
                webRequest.Proxy = Proxy ?? BuildProxy();
            }

            if (SecurityProtocol != RestSecurityProtocolType.SystemDefault)
            {
                // ServicePointManager.SecurityProtocol is process-wide, so this setting also
                // changes every other request in the process.
                ServicePointManager.SecurityProtocol = (SecurityProtocolType)SecurityProtocol;
            }

            // A body is never sent with GET, even if postData is supplied.
            if (!string.IsNullOrEmpty(postData) && method != WebRequestMethod.Get)
            {
                if (string.IsNullOrEmpty(webRequest.ContentType))
                {
                    webRequest.ContentType = "application/json";
                }

                // ContentLength is the UTF-8 byte count, not the string length; for example "é" is
                // 2 bytes, not 1.
                byte[] bytes = Encoding.UTF8.GetBytes(postData);
                
                webRequest.ContentLength = bytes.Length;

                Stream stream = webRequest.GetRequestStream();

                stream.Write(bytes, 0, bytes.Length);
                stream.Close();
            }

            WebResponse response;
            try
            {
                response = webRequest.GetResponse();
            }
            finally 
            {
                // Copied even when GetResponse throws, so the status reflects the last attempt.
                LastStatus = webRequest.LastStatus;
                LastStatusMessage = webRequest.LastStatusMessage;
            }


            CookieContainer = webRequest.CookiesContainer;
            
            // The caller owns the reader and must close it to release the connection.
            return new StreamReader(response.GetResponseStream());
        }

        /// <summary>
        /// Adds headers to the HTTP Request.
        /// </summary>
        /// <param name="webRequest">The web request to add the headers to.</param>
        /// <param name="headers">The collection of headers to parse through and add to the web request.</param>
        private static void AddHeadersToWebRequest(RequestWrapper webRequest, IEnumerable<RestRequestHeader> headers)
        {
            if (headers == null)
            {
                return;
            }

            foreach (RestRequestHeader header in headers)
            {
                if (String.IsNullOrEmpty(header.Name))
                {
                    continue;
                }

                // Restricted headers cannot be added through Headers, so they are routed to their
                // properties first.
                if (SetProtocolHeader(header, webRequest))
                {
                    continue;
                }

                // Overwrite rather than Add, because Add on an existing name would append a second
                // value.
                if (webRequest.Headers.AllKeys.Contains(header.Name))
                {
                    webRequest.Headers[header.Name] = header.Value;
                }
                else
                {
                    webRequest.Headers.Add(header.Name, header.Value);
                }
            }
        }

        /// <summary>
        /// Sets the value of the <paramref name="header"/> into the <paramref name="webRequest"/>, if the name of the
        /// <paramref name="header"/> is able to be set.
        /// </summary>
        /// <param name="header">The header to set into the <paramref name="webRequest"/>.</param>
        /// <param name="webRequest">The web request that the <paramref name="header"/> is going to be set into.</param>
        /// <returns>True if the header was set into the web request. False if the property that it pertains to is not able to be set it. 
        /// If this returns false, then add the header as a regular header.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ContentLength", Justification = "Is correct.")]
        private static bool SetProtocolHeader(RestRequestHeader header, RequestWrapper webRequest)
        {
            // Matched case-insensitively here, unlike the User-Agent presence check in
            // GetApiWebRequestStream.
            switch (header.Name.ToUpperInvariant())
            {
                case "ACCEPT":
                    webRequest.Accept = header.Value;
                    return true;
                case "EXPECT":
                    webRequest.Expect = header.Value;
                    return true;
                case "HOST":
                    webRequest.Host = header.Value;
                    return true;
                case "REFERER":
                    webRequest.Referer = header.Value;
                    return true;
                case "TRANSFER-ENCODING":
                    webRequest.TransferEncoding = header.Value;
                    return true;
                case "CONTENT-LENGTH":
                    try
                    {
                        webRequest.ContentLength = Convert.ToInt64(header.Value, System.Globalization.CultureInfo.InvariantCulture);
                    }
                    catch (FormatException)
                    {
                        throw new FormatException(
                           string.Format(System.Globalization.CultureInfo.InvariantCulture,
                           "Could not set the value of the ContentLength header because of a format exception. This occurs when the value " +
                           "set in the header was not a valid Int64 value. Value was '{0}'", header.Value));
                    }
                    catch (OverflowException)
                    {
                        throw new OverflowException(
               string.Format(System.Globalization.CultureInfo.InvariantCulture,
               "Could not set the value of the ContentLength header because of an overflow exception. This occurs when the value " +
               "set in the header was set to a value outside of {1} and {2}." + " Value was '{0}'", header.Value, Int64.MinValue, Int64.MaxValue));
                    }
                    return true;
                case "CONTENT-TYPE":
                    webRequest.ContentType = header.Value;
                    return true;
                case "RANGE":
                    webRequest.Range = header.Value;
                    return true;
                case "USER-AGENT":
                    webRequest.UserAgent = header.Value;
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Builds a proxy if the instance has a proxy host set on it.
        /// </summary>
        /// <returns>An instance of IProxy if the proxy host has been populated, otherwise it returns null.</returns>
        private IWebProxy BuildProxy()
        {
            // Built on every request, so changes to the proxy properties apply to the next call.
            WebProxy proxy = new WebProxy(ProxyHost, ProxyPort);

            // Without a domain, the two-argument credential is used.
            if (string.IsNullOrEmpty(ProxyDomain))
            {
                proxy.Credentials = new NetworkCredential(ProxyUserName, ProxyPassword);
            }
            else
            {
                proxy.Credentials = new NetworkCredential(ProxyUserName, ProxyPassword, ProxyDomain);
            }

            return proxy;
        }

        /// <summary>
        /// Calls the virtual method PreConnect.
        /// </summary>
        private void DoPreConnect()
        {
            //Did we already call it?
            if (_preConnectCalled)
            {
                return;
            }

            _preConnectCalled = true;
            PreConnect();
        }

        /// <summary>
        /// Called before a connection is made.
        /// </summary>
        protected virtual void PreConnect()
        {
        }
    }

    /// <summary>
    /// Provides static helper methods for the <see cref="RestConnection"/>. 
    /// </summary>
    public static class RestConnectionHelper
    {
        /// <summary>
        /// Determines if the authentication returned in the REST call was successful or not.
        /// </summary>
        /// <param name="results">The results returned from the REST call.</param>
        /// <param name="format">The format of the results.</param>
        /// <param name="successfulConnectionToken">The element to look for that determines if the connection was successful or not.</param>
        /// <returns>A boolean determining if authentication was successful.</returns>
        public static bool CheckSuccessfulAuthentication(string results, ApiReturnFormat format, string successfulConnectionToken)
        {
            switch (format)
            {
                case ApiReturnFormat.Json:
                    return CheckJsonSuccessfulAuthentication(results, successfulConnectionToken);
                case ApiReturnFormat.Xml:
                    return CheckXmlSuccessfulAuthentication(results, successfulConnectionToken);
                default:
                    throw new InvalidDataException("Invalid return format for the connection manager.");
            }
        }

        /// <summary>
        /// Determines if the authentication returned in the REST call was successful or not.
        /// </summary>
        /// <param name="results">The results returned from the REST call.</param>
        /// <param name="successfulConnectionToken">The element to look for that determines if the connection was successful or not.</param>
        /// <returns>A boolean determining if authentication was successful.</returns>
        private static bool CheckXmlSuccessfulAuthentication(string results, string successfulConnectionToken)
        {
            // XDocument.Load throws on malformed XML rather than returning false.
            using (StringReader reader = new StringReader(results))
            {
                // successfulConnectionToken is an XPath expression; authentication counts as
                // successful when it matches at least one element.
                return (System.Xml.Linq.XDocument.Load(reader)).XPathSelectElements(successfulConnectionToken).Any();
            }
        }

        /// <summary>
        /// Determines if the authentication returned in the REST call was successful or not.
        /// </summary>
        /// <param name="results">The results returned from the REST call.</param>
        /// <param name="successfulConnectionToken">The element to look for that determines if the connection was successful or not.</param>
        /// <returns>A boolean determining if authentication was successful.</returns>
        private static bool CheckJsonSuccessfulAuthentication(string results, string successfulConnectionToken)
        {
            // Parsed before the token check, so a non-object or malformed body throws even when
            // the token is empty.
            Newtonsoft.Json.Linq.JObject json = Newtonsoft.Json.Linq.JObject.Parse(results);

            if (string.IsNullOrEmpty(successfulConnectionToken))
            {
                return false;
            }

            // The token is a top-level property name, not a path. Matching uses the current
            // culture, not an ordinal comparison.
            if (!json.TryGetValue(successfulConnectionToken, StringComparison.CurrentCulture, out _))
            {
                return false;
            }

            // A property with an empty string value counts as failure; for example a JSON null
            // value gives an empty string and fails, while false gives "False" and passes.
            return !string.IsNullOrEmpty(json[successfulConnectionToken].ToString());
        }
    }
}
