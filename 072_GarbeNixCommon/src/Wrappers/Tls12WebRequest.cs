using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using nsoftware.IPWorksSSL;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// Wraps IPWorks to provide a fully supported WebRequest that supports Tls 1.2.
    /// </summary>
    [Serializable]
    public class Tls12WebRequest : WebRequest, IDisposable
    {
        #region Private Fields

        private Uri _uri;
        private readonly Https _client;
        private CustomRequestStream _requesStream;
        private WebHeaderCollection _headers;
        private long _contentLength;
        private string _method;
        private string _connectionGroupName;
        private ICredentials _credentials;
        private bool _useDefaultCredentials;
        private bool _preAuthenticate;
        private readonly object _lockObject = new object();

        #endregion

        #region Constructor, Initialization

        /// <summary>
        /// Initializes a new instance of the <see cref="Tls12WebRequest"/> class.
        /// </summary>
        /// <param name="uri">The URI this instance will reference.</param>
        public Tls12WebRequest(Uri uri)
        {
            _uri = uri;
            _client = new Https()
            {
                RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE",
            };
            _client.OnSSLServerAuthentication += HandleSSLServerAuthentication;
            var managedSecurityConfigResult = _client.Config("UseManagedSecurityAPI=true");
            
            // This allows for TLS 1.0, 1.1, and 1.2
            var sslEnabledProtocolsResult = _client.Config("SSLEnabledProtocols=4032");

            var tls12SignatureAlgorithms = _client.Config("TLS12SignatureAlgorithms=");

            _headers = new WebHeaderCollection();
            _contentLength = 0;
            _method = "GET";
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Tls12WebRequest"/> class from the specified instances of the <see cref="T:System.Runtime.Serialization.SerializationInfo"/> and <see cref="T:System.Runtime.Serialization.StreamingContext"/> classes.
        /// </summary>
        /// <param name="serializationInfo">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> instance that contains the information required to deserialize the new instance.</param>
        /// <param name="streamingContext">The <see cref="T:System.Runtime.Serialization.StreamingContext"/> instance that contains the source and destination of the serialized stream associated with the new instance.</param>
        protected Tls12WebRequest(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext)
        {
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            _client = new Https()
            {
                RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE",
            };
            _client.OnSSLServerAuthentication += HandleSSLServerAuthentication;
            _client.Config("UseManagedSecurityAPI=true");
            _client.Config("SSLEnabledProtocols=4032");
            _client.Config("TLS12SignatureAlgorithms=");

            _headers = (WebHeaderCollection)serializationInfo.GetValue("Headers", typeof(WebHeaderCollection));
            _contentLength = serializationInfo.GetInt64("ContentLength");
            _uri = (Uri)serializationInfo.GetValue("RequestUri", typeof(Uri));

            string useIPvResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "UseIPv6={0}", serializationInfo.GetBoolean("UseIPv6")));
            string useChunkedEncodingResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "UseChunkedEncoding={0}", serializationInfo.GetBoolean("UseChunkedEncoding")));
            string chunkSizeResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "ChunkSize={0}", serializationInfo.GetInt32("ChunkSize")));
            string get302RedirectResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "GetOn302Redirect={0}", serializationInfo.GetBoolean("GetOn302Redirect")));
            string reuseSslSessionResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "ReuseSSLSession={0}", serializationInfo.GetBoolean("ReuseSSLSession")));
            string followRedirectsResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "FollowRedirects={0}", serializationInfo.GetInt32("FollowRedirects")));
            string userAgentResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "UserAgent={0}", serializationInfo.GetString("UserAgent")));
            _client.AuthScheme = (HttpsAuthSchemes)serializationInfo.GetValue("AuthScheme", typeof(HttpsAuthSchemes));
            _client.Proxy = ConvertProxy((WebProxy)serializationInfo.GetValue("Proxy", typeof(WebProxy)));
            _client.Timeout = serializationInfo.GetInt32("Timeout");
            _headers["Content-Type"] = serializationInfo.GetString("ContentType");
            _method = serializationInfo.GetString("Method");
            _connectionGroupName = serializationInfo.GetString("ConnectionGroupName");
            _credentials = (ICredentials)serializationInfo.GetValue("Credentials", typeof(ICredentials));
            _useDefaultCredentials = serializationInfo.GetBoolean("UseDefaultCredentials");
            _preAuthenticate = serializationInfo.GetBoolean("PreAuthenticate");
        }

        /// <summary>
        /// Resets the URI
        /// </summary>
        /// <param name="uri"></param>
        public void ResetSetUri(Uri uri)
        {
            _uri = uri;
            _headers = new WebHeaderCollection();
            _contentLength = 0;
            _method = "GET";
        }

        #endregion

        #region Serializations

        /// <summary>
        /// Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> instance with the data needed to serialize the target object.
        /// </summary>
        /// <param name="serializationInfo">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> instance to populate with data.</param>
        /// <param name="streamingContext">The destination for this serialization.</param>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        protected override void GetObjectData(SerializationInfo serializationInfo, StreamingContext streamingContext)
        {
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            serializationInfo.AddValue("Headers", _headers, typeof(WebHeaderCollection));
            serializationInfo.AddValue("RequestUri", _uri, typeof(Uri));
            serializationInfo.AddValue("ContentLength", ContentLength);
            serializationInfo.AddValue("ContentType", ContentType);
            serializationInfo.AddValue("UseIPv6", UseIPv6);
            serializationInfo.AddValue("UseChunkedEncoding", UseChunkedEncoding);
            serializationInfo.AddValue("ChunkSize", ChunkSize);
            serializationInfo.AddValue("GetOn302Redirect", GetOn302Redirect);
            serializationInfo.AddValue("ReuseSSLSession", ReuseSslSession);
            serializationInfo.AddValue("FollowRedirects", FollowRedirects);
            serializationInfo.AddValue("UserAgent", UserAgent);
            serializationInfo.AddValue("AuthScheme", AuthScheme, typeof(HttpsAuthSchemes));
            serializationInfo.AddValue("Proxy", Proxy, typeof(WebProxy));
            serializationInfo.AddValue("Timeout", Timeout);
            serializationInfo.AddValue("Method", _method);
            serializationInfo.AddValue("ConnectionGroupName", ConnectionGroupName);
            serializationInfo.AddValue("Credentials", Credentials, typeof(ICredentials));
            serializationInfo.AddValue("UseDefaultCredentials", UseDefaultCredentials);
            serializationInfo.AddValue("PreAuthenticate", PreAuthenticate);

            base.GetObjectData(serializationInfo, streamingContext);
        }

        #endregion

        #region IPWorksInteractions
        /// <summary>
        /// Set a configuration value
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public void SetConfigValue(string key, string value)
        {
            var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "{0}={1}", key, value));
        }

        /// <summary>
        /// Get a configuration value
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public string GetConfigValue(string key)
        {
            return _client.Config(key);
        }

        /// <summary>
        /// True for IPv6, false to not (default).
        /// </summary>
        public bool UseIPv6 
        {
            get { return Convert.ToBoolean(_client.Config("UseIPv6"), CultureInfo.InvariantCulture); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "UseIPv6={0}", value)); }
        }

        /// <summary>
        /// True to indicate that chunked mode is requested for the corresponding http operations, False to indicate otherwise.
        /// </summary>
        public bool UseChunkedEncoding
        {
            get { return Convert.ToBoolean(_client.Config("UseChunkedEncoding"), CultureInfo.InvariantCulture); }
            set { _client.Config(string.Format(CultureInfo.InvariantCulture, "UseChunkedEncoding={0}", value)); }
        }

        /// <summary>
        /// If UseChunkedEncoding is set to true, this property specifies the size (in bytes) that chunks written to the stream should be.
        /// </summary>
        public int ChunkSize
        {
            get { return Convert.ToInt32(_client.Config("ChunkSize"), CultureInfo.InvariantCulture); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "ChunkSize={0}", value)); }
        }

        /// <summary>
        /// Specifies whether the control will automatically GET or HEAD the new URL if the server responds with 302.
        /// </summary>
        public bool GetOn302Redirect
        {
            get { return Convert.ToBoolean(_client.Config("GetOn302Redirect"), CultureInfo.InvariantCulture); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "GetOn302Redirect={0}", value)); }
        }

        /// <summary>
        /// Controls whether or not to reuse the previous session ID in the next subsequent request, if one is available. By default, a request will reuse the session ID for future connections to the same server and port to speed up the SSL handshake process. If this is unwanted, set this configuration field to False.
        /// </summary>
        public bool ReuseSslSession
        {
            get { return Convert.ToBoolean(_client.Config("ReuseSSLSession"), CultureInfo.InvariantCulture); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "ReuseSSLSession={0}", value)); }
        }

        /// <summary>
        /// Specifies whether redirects are followed.
        /// </summary>
        public FollowRedirect FollowRedirects
        {
            get { return (FollowRedirect)Enum.Parse(typeof(FollowRedirect), _client.Config("FollowRedirects")); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "FollowRedirects={0}", (int)value)); }
        }

        /// <summary>
        /// Contains the value sent in the User-Agent header of the HTTP request.
        /// </summary>
        public string UserAgent
        {
            get { return _client.Config("UserAgent"); }
            set { var configResult = _client.Config(string.Format(CultureInfo.InvariantCulture, "UserAgent={0}", value)); }
        }

        /// <summary>
        /// Specifies the authorization scheme used for the current user.
        /// </summary>
        public AuthorizationScheme AuthScheme
        {
            get
            {
                return _client.AuthScheme;
            }

            set
            {
                _client.AuthScheme = value;
            }
        }
        #endregion

        #region Handlers

        private static void HandleSSLServerAuthentication(object sender, HttpsSSLServerAuthenticationEventArgs e)
        {
            if (!e.Accept)
            {
                throw new Tls12CertificateStatusException(e.Status);
            }

            e.Accept = true;
        }

        private static bool IsValidSecureChannelError(string status)
        {
            var validErrorStatusMessages = new[]
            {
                "[800B0109] A certification chain processed correctly but terminated in a root certificate not trusted by the trust provider.",
                "[113] Server name does not match server certificate",
            };
            return validErrorStatusMessages.Contains(status);
        }
        #endregion

        #region Proxy

        /// <summary>
        /// Returns a <see cref="T:System.IO.Stream"/> for writing data to the Internet resource.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.IO.Stream"/> for writing data to the Internet resource.
        /// </returns>
        public override Stream GetRequestStream()
        {
            _requesStream = new CustomRequestStream();
            return _requesStream;
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the network proxy to use to access this Internet resource.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Net.IWebProxy"/> instance to use.
        /// </returns>
        public override System.Net.IWebProxy Proxy
        {
            get { return ConvertProxy(_client.Proxy); }
            set { _client.Proxy = ConvertProxy((WebProxy)value); }
        }

        /// <summary>
        /// Gets or sets the authentication scheme for the proxy.
        /// </summary>
        public AuthorizationScheme ProxyAuthenticationScheme { get; set; }

        private static WebProxy ConvertProxy(Proxy providedProxy)
        {
            if (string.IsNullOrEmpty(providedProxy.Server))
            {
                return null;
            }

            WebProxy proxy = new WebProxy(providedProxy.Server, providedProxy.Port);

            if (providedProxy.User.Contains("\\"))
            {
                var splitUser = providedProxy.User.Split('\\');
                proxy.Credentials = new NetworkCredential(splitUser[0], providedProxy.Password, splitUser[1]);
            }
            else
            {
                proxy.Credentials = new NetworkCredential(providedProxy.User, providedProxy.Password);
            }

            return proxy;
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Not going to dispose object in this case")]
        private Proxy ConvertProxy(WebProxy providedProxy)
        {
            if (providedProxy == null)
            {
                return new Proxy();
            }

            NetworkCredential credentials = (NetworkCredential)providedProxy.Credentials;

            Proxy prox = new Proxy
            {
                AuthScheme = ProxyAuthenticationScheme,
                User = credentials != null ? GetUserName(credentials) : string.Empty,
                Password = credentials != null ? credentials.Password : string.Empty,
                Server = providedProxy.Address.Host,
                Port = providedProxy.Address.Port,
            };

            return prox;
        }

        #endregion

        #region IO

        /// <summary>
        /// When overridden in a descendant class, returns a response to an Internet request.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Net.WebResponse"/> containing the response to the Internet request.
        /// </returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Passing the object into _client. Cannot dispose.")]
        public override WebResponse GetResponse()
        {
            lock (_lockObject)
            {
                WebHeaderCollection additionalHeaderCollection = new WebHeaderCollection();

                foreach (string headerKey in Headers.AllKeys)
                {
                    if (headerKey.Equals("Content-Type", StringComparison.OrdinalIgnoreCase))
                    {
                        _client.ContentType = Headers[headerKey];
                    }
                    else
                    {
                        additionalHeaderCollection.Add(headerKey, Headers[headerKey]);
                    }
                }

                if (!UseDefaultCredentials)
                {
                    if (Credentials != null)
                    {
                        var networkCredentials = Credentials.GetCredential(RequestUri, "basic");
                        _client.User = GetUserName(networkCredentials);
                        _client.Password = networkCredentials.Password;
                    }
                }
                else
                {
                    var networkCredentials = CredentialCache.DefaultCredentials.GetCredential(RequestUri, "basic");
                    _client.User = GetUserName(networkCredentials);
                    _client.Password = networkCredentials.Password;
                }


                if (additionalHeaderCollection.Count > 0)
                {
                    _client.OtherHeaders = additionalHeaderCollection.ToString();
                }

                MemoryStream upLoadStream = null;

                if (_requesStream != null)
                {
                    upLoadStream = new MemoryStream(_requesStream.Content);
                    _client.SetUploadStream(upLoadStream);
                }


                using (MemoryStream downloadStream = new MemoryStream())
                {
                    _client.SetDownloadStream(downloadStream);

                    try
                    {
                        string uri = RequestUri.ToString();
                        if (string.Equals(Method, "GET", StringComparison.OrdinalIgnoreCase))
                        {
                            _client.Get(uri);
                        }
                        else
                        {
                            _client.HTTPMethod = Method;
                            _client.Post(uri);
                        }

                        GetStatusCodeAndMessage(_client.StatusLine);


                        byte[] bytes = downloadStream.ToArray();

                        if (bytes.Length == 0 && _client.TransferredDataB != null && _client.TransferredDataB.Length != 0)
                        {
                            DownloadedData = _client.TransferredDataB;
                        }
                        else
                        {
                            DownloadedData = bytes;
                        }
                    }
                    catch (Exception) // Intended to be broad
                    {
                        GetStatusCodeAndMessage(_client.StatusLine);

                        if (_client.TransferredDataB != null && _client.TransferredDataB.Length != 0)
                        {
                            DownloadedData = _client.TransferredDataB;
                        }
                        else
                        {
                            throw;
                        }
                    }
                }

                if (upLoadStream != null)
                {
                    upLoadStream.Dispose();
                }

                return new Tls12WebResponse(_client, this);
            }
        }

        /// <summary>
        /// Gets the username.
        /// </summary>
        /// <returns>Domain\Username or Username</returns>
        private static string GetUserName(NetworkCredential networkCredential)
        {
            if (string.IsNullOrEmpty(networkCredential.Domain))
            {
                return networkCredential.UserName;
            }

            return string.Format(CultureInfo.InvariantCulture, "{0}\\{1}", networkCredential.Domain, networkCredential.UserName);
        }

        /// <summary>
        /// When overridden in a descendant class, returns the URI of the Internet resource associated with the request.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Uri"/> representing the resource associated with the request.
        /// </returns>
        public override Uri RequestUri
        {
            get { return _uri; }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the content length of the request data.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// The number of bytes of request data.
        /// </returns>
        public override long ContentLength
        {
            get
            {
                return _contentLength;
            }

            set
            {
                _contentLength = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the content type of the request data being sent.
        /// </summary>
        /// <returns>
        /// The content type of the request data.
        /// </returns>
        public override string ContentType
        {
            get
            {
                return _headers["Content-Type"];

            }

            set
            {
                _headers["Content-Type"] = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the protocol method to use in this request.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// The protocol method to use in this request.
        /// </returns>
        public override string Method
        {
            get
            {
                return _method;
            }

            set
            {
                _method = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets a collection of header name/value pairs associated with the request.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// A <see cref="T:System.Net.WebHeaderCollection"/> containing header name/value pairs.
        /// </returns>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Overriding base collection")]
        public override WebHeaderCollection Headers
        {
            get
            {
                return _headers;
            }

            set
            {
                _headers = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the name of the connection group for the request.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// The name of the connection group for the request.
        /// </returns>
        public override string ConnectionGroupName
        {
            get
            {
                return _connectionGroupName;
            }

            set
            {
                _connectionGroupName = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the network credentials used for
        /// authenticating the request with the Internet resource.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// An <see cref="T:System.Net.ICredentials"/> containing the authentication credentials
        /// associated with the request. The default is null.
        /// </returns>
        public override ICredentials Credentials
        {
            get
            {
                return _credentials;
            }

            set
            {
                _credentials = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the default credentials of the current user are sent with the request.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// True if the default credentials are used; otherwise, false.
        /// </returns>
        public override bool UseDefaultCredentials
        {
            get
            {
                return _useDefaultCredentials;
            }

            set
            {
                _useDefaultCredentials = value;
            }
        }

        /// <summary>
        /// When overridden in a descendant class, indicates whether to
        /// send an authorization header even before an ICredentials is attempted.
        /// Even if this is set to false, the WebRequest algorithm may still send an authorization header
        /// because the AuthenticationManager pre-authentication algorithm or because the AuthenticationPolicy induces pre-authentication for HTTP.
        /// The default value is false.
        /// </summary>
        /// <value></value>
        /// <returns>
        /// True if an authorization header should be sent to the server before an ICredentials is attempted; otherwise, false.
        /// The default value is false.
        /// </returns>
        public override bool PreAuthenticate
        {
            get
            {
                return _preAuthenticate;
            }

            set
            {
                _preAuthenticate = value;
            }
        }

        /// <summary>
        /// Gets the Last Status Code
        /// </summary>
        public int LastStatus { get; private set; }

        /// <summary>
        /// Gets the last status message
        /// </summary>
        public string LastStatusMessage { get; private set; }

        /// <summary>
        /// Processes the status.
        /// </summary>
        /// <param name="status">The status.</param>
        private void GetStatusCodeAndMessage(string status)
        {
            if (string.IsNullOrEmpty(status))
            {
                return;
            }

            var regex = new Regex(@"HTTP[S]?/\d\.\d\s([0-9]+)\s([A-Za-z\.\s]+)");
            var match = regex.Match(status);

            if (match.Success)
            {
                LastStatus = int.Parse(match.Groups[1].Value, CultureInfo.InvariantCulture);
                LastStatusMessage = match.Groups[2].Value;
            }
            else
            {
                var tokenized = status.Split(' ');
                LastStatus = int.Parse(tokenized[1], CultureInfo.InvariantCulture);
                LastStatusMessage = tokenized[2];
            }
        }

        /// <summary>
        /// When overridden in a descendant class, gets or sets the time-out value in milliseconds for the <see cref="GetResponse"/> and <see cref="GetRequestStream"/> methods.
        /// </summary>
        /// <returns>
        /// The number of milliseconds to wait before time-out.
        /// </returns>
        public override int Timeout
        {
            get
            {
                return _client.Timeout <= 0 ? -1 : _client.Timeout;
            }
            set
            {
                _client.Timeout = Math.Max(0, value);
            }
        }

        /// <summary>
        /// Begins an asynchronous request for an Internet stream to use to write data.
        /// </summary>
        /// <param name="callback">The <see cref="T:System.AsyncCallback"/> delegate.</param>
        /// <param name="state">An object containing state information for this asynchronous request.</param>
        /// <returns>
        /// An <see cref="T:System.IAsyncResult"/> that references the asynchronous request.
        /// </returns>
        public override IAsyncResult BeginGetRequestStream(AsyncCallback callback, object state)
        {
            var result = new AsyncResult<Stream>(callback, state);
            bool status = ThreadPool.QueueUserWorkItem(GetRequestStreamCallback, result);
            return result;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled from ThreadPool scope")]
        private void GetRequestStreamCallback(object state)
        {
            var asyncResult = (AsyncResult<Stream>)state;
            try
            {
                var result = GetRequestStream();
                asyncResult.SetAsCompleted(result, false);
            }
            catch (Exception ex)
            {
                asyncResult.SetAsCompleted(ex, false);
            }
        }

        /// <summary>
        /// Ends an asynchronous request for a <see cref="T:System.IO.Stream"/> instance that the application uses to write data.
        /// </summary>
        /// <param name="asyncResult">An <see cref="T:System.IAsyncResult"/> object obtained from a previous call to the <see cref="M:System.Net.WebRequest.BeginGetRequestStream(System.AsyncCallback,System.Object)"/> method.</param>
        /// <returns>
        /// A <see cref="T:System.IO.Stream"/> to use to write request data.
        /// </returns>
        public override Stream EndGetRequestStream(IAsyncResult asyncResult)
        {
            return ((AsyncResult<Stream>)asyncResult).EndInvoke();
        }

        /// <summary>
        /// Begins an asynchronous request to an Internet resource.
        /// </summary>
        /// <param name="callback">The <see cref="T:System.AsyncCallback"/> to invoke when the response is returned.</param>
        /// <param name="state">An object containing state information for this asynchronous request.</param>
        /// <returns>
        /// An <see cref="T:System.IAsyncResult"/> that references the asynchronous request.
        /// </returns>
        public override IAsyncResult BeginGetResponse(AsyncCallback callback, object state)
        {
            var result = new AsyncResult<WebResponse>(callback, state);
            bool status = ThreadPool.QueueUserWorkItem(GetResponseCallback, result);
            return result;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled from ThreadPool scope")]
        private void GetResponseCallback(object state)
        {
            var asyncResult = (AsyncResult<WebResponse>)state;
            try
            {
                var result = GetResponse();
                asyncResult.SetAsCompleted(result, false);
            }
            catch (Exception ex)
            {
                asyncResult.SetAsCompleted(ex, false);
            }
        }

        /// <summary>
        /// Ends an asynchronous request to an Internet resource.
        /// </summary>
        /// <param name="asyncResult">An <see cref="T:System.IAsyncResult"/> obtained from a previous call to <see cref="M:System.Net.WebRequest.BeginGetResponse(System.AsyncCallback,System.Object)"/>.</param>
        /// <returns>
        /// A <see cref="T:System.Net.WebResponse"/> containing the response from the Internet resource.
        /// </returns>
        public override WebResponse EndGetResponse(IAsyncResult asyncResult)
        {
            return ((AsyncResult<WebResponse>)asyncResult).EndInvoke();
        }

        /// <summary>
        /// Cancels an asynchronous request to an Internet resource.
        /// </summary>
        public override void Abort()
        {
            // No cancellable operations.
        }

        /// <summary>
        /// Gets the downloaded data.
        /// </summary>
        /// <value>The downloaded data.</value>
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "Need to return byte array")]
        public byte[] DownloadedData { get; private set; }

        #endregion

        #region IDisposable
        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the <see cref="Tls12WebRequest"/> is reclaimed by garbage collection.
        /// </summary>
        ~Tls12WebRequest()
        {
            this.Dispose(false);
        }


        /// <summary>
        /// Releases all resources used by the current instance of the <see cref="T:System.Net.WebRequest"/> class.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="T:System.Net.WebRequest"/> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to releases only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposing)
            {
                return;
            }

            // Called via myClass.Dispose(). 
            // OK to use any private object references
            if (_requesStream != null)
            {
                _requesStream.Dispose();
            }
            if (_client != null)
            {
                _client.Dispose();
            }
        }
        #endregion

        private class CustomRequestStream : MemoryStream
        {
            public CustomRequestStream()
            {
            }

            public byte[] Content { get; private set; }

            protected override void Dispose(bool disposing)
            {
                Content = ToArray();
                base.Dispose(disposing);
            }
        }
    }
}
