namespace GarbeNix.Common.Wrappers
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Net;
	using System.Runtime.Serialization;
	using System.Text.RegularExpressions;
	using System.Threading;
	using GarbeNix.Common.Helper;

	/// <summary>
	/// Wraps IPWorksSSL to perform web requests. This class has been modeled closely to WebRequest.
	/// </summary>
	[Serializable]
	public class Tls12WebRequest : WebRequest, IDisposable
	{
		/// <summary>
		/// Synchronisation object, as the IPWorks control is not thread-safe
		/// </summary>
		private readonly object syncRoot = new object();

		/// <summary>
		/// The IPWorksSSL web request object
		/// </summary>
		private readonly nsoftware.IPWorksSSL.Https client;

		/// <summary>
		/// The connection group name
		/// </summary>
		private string connectionGroup;

		/// <summary>
		/// The content length
		/// </summary>
		private long contentLength;

		/// <summary>
		/// The cookie container
		/// </summary>
		private CookieContainer cookies = new CookieContainer();

		/// <summary>
		/// The network credentials
		/// </summary>
		private ICredentials credentials;

		/// <summary>
		/// The headers
		/// </summary>
		private WebHeaderCollection headers;

		/// <summary>
		/// The method
		/// </summary>
		private string method;

		/// <summary>
		/// The preAuthenticate flag
		/// </summary>
		private bool preAuthenticate;

		/// <summary>
		/// The request stream
		/// </summary>
		private Stream requestStream;

		/// <summary>
		/// The requested uri
		/// </summary>
		private Uri uri;

		/// <summary>
		/// The useDefaultCredentials flag
		/// </summary>
		private bool useDefaultCredentials;

		/// <summary>
		/// Downloaded data
		/// </summary>
		private byte[] downloadedData;

		/// <summary>
		/// Status code of response
		/// </summary>
		private int lastStatus;

		/// <summary>
		/// Message of response
		/// </summary>
		private string lastStatusMessage;

		private AuthorizationScheme proxyAuthenticationScheme;

		/// <summary>
		/// Initializes a new instance of the <see cref="Tls12WebRequest" /> class.
		/// </summary>
		/// <param name="uri">The requested URI.</param>
		public Tls12WebRequest(Uri uri)
		{
			// The URI is kept as given; it is passed to the component as a string only when
			// GetResponse runs, and it is the key for credential lookup.
			this.uri = uri;
			// One component instance serves every call on this request, so settings and cookies
			// added to it stay in place across repeated GetResponse calls.
			this.client = new nsoftware.IPWorksSSL.Https();
			this.client.RuntimeLicense = "YOUR-IPWORKS-RUNTIME-LICENSE";
			// Certificate checks are routed through OnSSLServerAuthentication, which turns a
			// rejected server certificate into an exception out of Get or Post.
			this.client.OnSSLServerAuthentication += OnSSLServerAuthentication;

			// Alter settings to mirror standard WebRequest
			this.client.Config("FollowRedirects=false");
			// A 302 reply is re-issued as a GET, as the standard HTTP request does when redirects
			// are followed.
			this.client.Config("GetOn302Redirect=true");
			// Each request gets a new TLS handshake instead of resuming an earlier session.
			this.client.Config("ReuseSslSession=false");

			// These three assignments are the same defaults ResetSetUri restores, so a reset
			// request starts like a new one.
			this.headers = new WebHeaderCollection();
			this.contentLength = 0;
			this.method = "GET";
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tls12WebRequest" /> class.
		/// </summary>
		/// <param name="serializationInfo">The serialization info.</param>
		/// <param name="streamingContext">The streaming context.</param>
		/// <exception cref="System.ArgumentNullException"><paramref name="serializationInfo" /> was null</exception>
		protected Tls12WebRequest(SerializationInfo serializationInfo, StreamingContext streamingContext)
			: base(serializationInfo, streamingContext)
		{
			if (serializationInfo == null)
			{
				throw new ArgumentNullException("serializationInfo");
			}

			// Each value is read under the same key that GetObjectData writes it with; renaming a
			// key on one side only makes deserialization throw.
			this.headers = (WebHeaderCollection)serializationInfo.GetValue("Headers", typeof(WebHeaderCollection));
			this.contentLength = serializationInfo.GetInt64("ContentLength");
			this.uri = (Uri)serializationInfo.GetValue("RequestUri", typeof(Uri));

			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UseIPv6={0}", serializationInfo.GetBoolean("UseIPv6")));
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UseChunkedEncoding={0}", serializationInfo.GetBoolean("UseChunkedEncoding")));
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "ChunkSize={0}", serializationInfo.GetInt32("ChunkSize")));

			// Boolean settings are written as the invariant "True"/"False" text and read back with
			// Convert.ToBoolean in the matching properties.
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "GetOn302Redirect={0}", serializationInfo.GetBoolean("GetOn302Redirect")));
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "ReuseSslSession={0}", serializationInfo.GetBoolean("ReuseSslSession")));
			// FollowRedirects is stored as an int here, matching the numeric form the
			// FollowRedirects setter sends to the component.
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "FollowRedirects={0}", serializationInfo.GetInt32("FollowRedirects")));
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UserAgent={0}", serializationInfo.GetString("UserAgent")));

			this.client.AuthScheme = (nsoftware.IPWorksSSL.HttpsAuthSchemes)serializationInfo.GetValue("client.AuthScheme", typeof(nsoftware.IPWorksSSL.HttpsAuthSchemes));
			// A stored proxy must be a WebProxy with an address, or the conversion throws; none
			// stored leaves the component without a proxy.
			this.client.Proxy = this.ConvertToIpWorksSslProxy((WebProxy)serializationInfo.GetValue("Proxy", typeof(WebProxy)));
			this.client.Timeout = serializationInfo.GetInt32("Timeout");

			// Content type lives in the header collection, not a field, so it is restored after
			// Headers has been replaced above.
			this.headers["Content-Type"] = serializationInfo.GetString("ContentType");
			this.method = serializationInfo.GetString("method");
			this.connectionGroup = serializationInfo.GetString("connectionGroup");
			this.credentials = (ICredentials)serializationInfo.GetValue("credentials", typeof(ICredentials));
			this.useDefaultCredentials = serializationInfo.GetBoolean("useDefaultCredentials");
			this.preAuthenticate = serializationInfo.GetBoolean("preAuthenticate");
		}

		/// <summary>
		/// Finalizes an instance of the <see cref="Tls12WebRequest" /> class.
		/// </summary>
		~Tls12WebRequest()
		{
			// The finalizer passes false, and Dispose(false) returns at once, so no managed object
			// is touched during finalization.
			this.Dispose(false);
		}

		/// <summary>
		/// Gets or sets the authorization scheme.
		/// </summary>
		/// <value>
		/// The authorization scheme.
		/// </value>
		public AuthorizationScheme AuthScheme
		{
			get { return (AuthorizationScheme)this.client.AuthScheme; }
			set { this.client.AuthScheme = (nsoftware.IPWorksSSL.HttpsAuthSchemes)value; }
		}

		/// <summary>
		/// Gets or sets the chunk size.
		/// </summary>
		/// <value>
		/// The size of the chunk.
		/// </value>
		public int ChunkSize
		{
			// The component hands back configuration values as text, so every typed property here
			// parses or formats with the invariant culture.
			get { return Convert.ToInt32(this.client.Config("ChunkSize"), System.Globalization.CultureInfo.InvariantCulture); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "ChunkSize={0}", value)); }
		}

		/// <summary>
		/// Gets or sets the name of the connection group.
		/// </summary>
		/// <value>
		/// The name of the connection group.
		/// </value>
		public override string ConnectionGroupName
		{
			get { return this.connectionGroup; }
			set { this.connectionGroup = value; }
		}

		/// <summary>
		/// Gets or sets the content length.
		/// </summary>
		/// <value>
		/// The content length.
		/// </value>
		public override long ContentLength
		{
			get { return this.contentLength; }
			set { this.contentLength = value; }
		}

		/// <summary>
		/// Gets or sets the content type.
		/// </summary>
		/// <value>
		/// The content type.
		/// </value>
		public override string ContentType
		{
			// Reading and writing go through the header collection, so replacing Headers also
			// replaces the content type.
			get { return this.headers["Content-Type"]; }
			set { this.headers["Content-Type"] = value; }
		}

		/// <summary>
		/// Gets or sets the cookie container.
		/// </summary>
		/// <value>
		/// The cookie container.
		/// </value>
		public CookieContainer CookieContainer
		{
			get { return this.cookies; }
			set { this.cookies = value; }
		}

		/// <summary>
		/// Gets or sets the network credentials.
		/// </summary>
		/// <value>
		/// The credentials.
		/// </value>
		public override ICredentials Credentials
		{
			get { return this.credentials; }
			set { this.credentials = value; }
		}

		/// <summary>
		/// Gets the data that has been downloaded
		/// </summary>
		public byte[] DownloadedData
		{
			get
			{
				return this.downloadedData;
			}
		}

		/// <summary>
		/// Written only by GetResponse; it holds the body of the most recent call, and the response
		/// reads it later.
		/// </summary>
		private void SetDownloadedData(byte[] c)
		{
			this.downloadedData = c;
		}

		/// <summary>
		/// Gets or sets the follow redirects policy.
		/// </summary>
		/// <value>
		/// The follow redirects.
		/// </value>
		public FollowRedirect FollowRedirects
		{
			// Enum.Parse accepts the numeric text the component returns, since the setter stores
			// the value as an int.
			get { return (FollowRedirect)Enum.Parse(typeof(FollowRedirect), this.client.Config("FollowRedirects")); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "FollowRedirects={0}", (int)value)); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [get on302 redirect].
		/// </summary>
		/// <value>
		///   <c>true</c> if [get on302 redirect]; otherwise, <c>false</c>.
		/// </value>
		public bool GetOn302Redirect
		{
			get { return Convert.ToBoolean(this.client.Config("GetOn302Redirect"), System.Globalization.CultureInfo.InvariantCulture); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "GetOn302Redirect={0}", value)); }
		}

		/// <summary>
		/// Gets or sets the headers.
		/// </summary>
		/// <value>
		/// The headers.
		/// </value>
		public override WebHeaderCollection Headers
		{
			get { return this.headers; }
			set { this.headers = value; }
		}

		/// <summary>
		/// Gets the last response status code
		/// </summary>
		public int LastStatus
		{
			get
			{
				return this.lastStatus;
			}
		}

		/// <summary>
		/// Set from the parsed status line; it stays 0 until a status line has been parsed.
		/// </summary>
		private void SetLastStatus(int c)
		{
			this.lastStatus = c;
		}

		/// <summary>
		/// Last Response IPWorksSSL Status Message
		/// </summary>
		public string LastStatusMessage
		{
			get
			{
				return this.lastStatusMessage;
			}
		}

		private void SetLastStatusMessage(string c)
		{
			this.lastStatusMessage = c;
		}

		/// <summary>
		/// Gets or sets the method.
		/// </summary>
		/// <value>
		/// The method.
		/// </value>
		public override string Method
		{
			get { return this.method; }
			set { this.method = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [pre authenticate].
		/// </summary>
		/// <value>
		/// <c>true</c> if [pre authenticate]; otherwise, <c>false</c>.
		/// </value>
		public override bool PreAuthenticate
		{
			get { return this.preAuthenticate; }
			set { this.preAuthenticate = value; }
		}

		/// <summary>
		/// Gets or sets the proxy.
		/// </summary>
		/// <value>
		/// The proxy.
		/// </value>
		public override IWebProxy Proxy
		{
			// Each read builds a new WebProxy, so changing the returned object does not change the
			// component's proxy.
			get { return ConvertToWebProxy(this.client.Proxy); }
			// Only a WebProxy is accepted; any other IWebProxy fails the cast.
			set { this.client.Proxy = this.ConvertToIpWorksSslProxy((WebProxy)value); }
		}

		/// <summary>
		/// Gets or sets the proxy authentication scheme.
		/// </summary>
		/// <value>
		/// The proxy authentication scheme.
		/// </value>
		public AuthorizationScheme ProxyAuthenticationScheme
		{
			// The scheme is copied into the component proxy only when Proxy is set, so set this
			// before Proxy.
			get { return this.proxyAuthenticationScheme; }
			set { this.proxyAuthenticationScheme = value; }
		}

		/// <summary>
		/// Gets the requested URI.
		/// </summary>
		/// <value>
		/// The request URI.
		/// </value>
		public override Uri RequestUri
		{
			get { return this.uri; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [reuse SSL session].
		/// </summary>
		/// <value>
		///   <c>true</c> if [reuse SSL session]; otherwise, <c>false</c>.
		/// </value>
		public bool ReuseSslSession
		{
			get { return Convert.ToBoolean(this.client.Config("ReuseSslSession"), System.Globalization.CultureInfo.InvariantCulture); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "ReuseSslSession={0}", value)); }
		}

		/// <summary>
		/// Gets or sets the timeout.
		/// </summary>
		/// <value>
		/// The timeout.
		/// </value>
		public override int Timeout
		{
			get
			{
				// Zero or less on the component is reported as -1, the WebRequest value for no
				// timeout.
				if (this.client.Timeout <= 0)
				{
					return -1;
				}

				return this.client.Timeout;
			}

			// Negative values, including -1, are stored as 0, which the getter reports back as -1.
			set { this.client.Timeout = Math.Max(0, value); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether to use chunked encoding.
		/// </summary>
		/// <value>
		/// <c>true</c> if [use chunked encoding]; otherwise, <c>false</c>.
		/// </value>
		public bool UseChunkedEncoding
		{
			get { return Convert.ToBoolean(this.client.Config("UseChunkedEncoding"), System.Globalization.CultureInfo.InvariantCulture); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UseChunkedEncoding={0}", value)); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [use default credentials].
		/// </summary>
		/// <value>
		/// <c>true</c> if [use default credentials]; otherwise, <c>false</c>.
		/// </value>
		public override bool UseDefaultCredentials
		{
			get { return this.useDefaultCredentials; }
			set { this.useDefaultCredentials = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether to use IPv6.
		/// </summary>
		/// <value>
		///   <c>true</c> if [use I pv6]; otherwise, <c>false</c>.
		/// </value>
		public bool UseIPv6
		{
			get { return Convert.ToBoolean(this.client.Config("UseIPv6"), System.Globalization.CultureInfo.InvariantCulture); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UseIPv6={0}", value)); }
		}

		/// <summary>
		/// Gets or sets the user agent.
		/// </summary>
		/// <value>
		/// The user agent.
		/// </value>
		public string UserAgent
		{
			get { return this.client.Config("UserAgent"); }
			set { this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "UserAgent={0}", value)); }
		}

		/// <summary>
		/// Gets all cookies.
		/// </summary>
		/// <param name="c">The cookie container.</param>
		/// <returns>Enumerable list of all cookies</returns>
		public static IEnumerable<Cookie> GetAllCookies(CookieContainer c)
		{
			// Reads private fields of CookieContainer by reflection, so this depends on the
			// framework's internal layout; if a field name differs, GetField returns null and the
			// call throws.
			var domainTable = (Hashtable)c.GetType().GetField("m_domainTable", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(c);
			foreach (DictionaryEntry domain in domainTable)
			{
				// Each domain entry holds a sorted list of paths, and each path holds the cookies
				// for it.
				var paths = (SortedList)domain.Value.GetType().GetField("m_list", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(domain.Value);
				foreach (DictionaryEntry path in paths)
				{
					var cookieCol = (CookieCollection)path.Value;
					foreach (Cookie cookie in cookieCol)
					{
						// Results come lazily; changing the container while enumerating can make
						// the underlying collections throw.
						yield return cookie;
					}
				}
			}
		}

		/// <summary>
		/// Aborts this instance.
		/// </summary>
		public override void Abort()
		{
		}

		/// <summary>
		/// Begins the asynchronous get request stream.
		/// </summary>
		/// <param name="callback">The callback.</param>
		/// <param name="state">The state.</param>
		/// <returns>IAsyncResult.</returns>
		public override IAsyncResult BeginGetRequestStream(AsyncCallback callback, object state)
		{
			// The stream is created on a pool thread and handed back through the async result;
			// EndGetRequestStream reads it from there.
			var result = new AsyncResult<Stream>(callback, state);
			ThreadPool.QueueUserWorkItem(this.StartRequest, result);
			return result;
		}

		/// <summary>
		/// Begins the get response.
		/// </summary>
		/// <param name="callback">The callback.</param>
		/// <param name="state">The state.</param>
		/// <returns>IAsyncResult.</returns>
		public override IAsyncResult BeginGetResponse(AsyncCallback callback, object state)
		{
			// GetResponse runs on a pool thread; failures are stored in the async result instead
			// of escaping on that thread.
			var result = new AsyncResult<WebResponse>(callback, state);
			ThreadPool.QueueUserWorkItem(this.GetAsyncWebResponse, result);
			return result;
		}

		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			System.GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Ends the asynchronous get request stream.
		/// </summary>
		/// <param name="asyncResult">The asynchronous result.</param>
		/// <returns>The request stream</returns>
		public override Stream EndGetRequestStream(IAsyncResult asyncResult)
		{
			// The cast requires the result to come from BeginGetRequestStream on this type.
			return ((AsyncResult<Stream>)asyncResult).Result;
		}

		/// <summary>
		/// Ends the get response.
		/// </summary>
		/// <param name="asyncResult">The asynchronous result.</param>
		/// <returns>WebResponse.</returns>
		public override WebResponse EndGetResponse(IAsyncResult asyncResult)
		{
			return ((AsyncResult<WebResponse>)asyncResult).Result;
		}

		/// <summary>
		/// Gets the configuration value for the given key
		/// </summary>
		/// <param name="key">The configuration key.</param>
		/// <returns>The configuration value</returns>
		public string GetConfigValue(string key)
		{
			return this.client.Config(key);
		}

		/// <summary>
		/// Gets the request stream.
		/// </summary>
		/// <returns>Request stream</returns>
		public override Stream GetRequestStream()
		{
			// Every call makes a new buffer and drops the previous one, so only the last stream
			// returned is uploaded.
			this.requestStream = new RequestMemoryStream();
			return this.requestStream;
		}

		/// <summary>
		/// Gets the System.Net.WebResponse object associated with this SSL HTTP request.
		/// </summary>
		/// <returns>The web response.</returns>
		public override WebResponse GetResponse()
		{
			// The component is not thread-safe, so the whole send and receive is one critical
			// section on this request.
			lock (this.syncRoot)
			{
				var requestHeaders = new WebHeaderCollection();
				foreach (var key in this.Headers.AllKeys)
				{
					// Content-Type is set through its own component property; every other header
					// is sent as raw header text.
					if (key.Equals("Content-Type", StringComparison.OrdinalIgnoreCase))
					{
						this.client.ContentType = this.Headers[key];
					}
					else
					{
						requestHeaders.Add(key, this.Headers[key]);
					}
				}

				// Cookies are flattened to name and value only; path, domain and expiry are not
				// sent to the component.
				foreach (var currentCookie in GetAllCookies(this.cookies))
				{
					this.client.Cookies.Add(new nsoftware.IPWorksSSL.HTTPCookie(currentCookie.Name, currentCookie.Value));
				}

				// Explicit credentials are used only when default credentials are off; with
				// neither, User and Password keep whatever they held before.
				if (!this.UseDefaultCredentials && this.Credentials != null)
				{
					// Credentials are looked up for the "Basic" scheme whatever AuthScheme is set
					// to.
					var credential = this.Credentials.GetCredential(this.RequestUri, "Basic");
					this.client.User = GetFullyQualifiedUserName(credential);
					this.client.Password = credential.Password;
				}
				else if (this.UseDefaultCredentials)
				{
					var defaultCredential = CredentialCache.DefaultCredentials.GetCredential(this.RequestUri, "Basic");
					this.client.User = GetFullyQualifiedUserName(defaultCredential);
					this.client.Password = defaultCredential.Password;
				}

				if (requestHeaders.Count > 0)
				{
					// WebHeaderCollection.ToString gives "Name: value" lines ending in CRLF, the
					// form the component takes as extra headers.
					this.client.OtherHeaders = requestHeaders.ToString();
				}

				MemoryStream uploadStream = null;

				if (this.requestStream != null)
				{
					// The request stream must already be disposed or closed so its bytes were
					// captured into Data(); before that Data() is null.
					uploadStream = new MemoryStream(((RequestMemoryStream)this.requestStream).Data());
					this.client.SetUploadStream(uploadStream);
				}

				using (var downloadStream = new MemoryStream())
				{
					try
					{
						this.client.SetDownloadStream(downloadStream);

						// Trap the response check otherwise it will drop out here
						var uri = this.RequestUri.ToString();
						if (string.Equals(this.Method, "GET", StringComparison.OrdinalIgnoreCase))
						{
							this.client.Get(uri);
						}
						else
						{
							this.client.HTTPMethod = this.Method;
							this.client.Post(uri);
						}

						// Status is parsed before the body is read so LastStatus is current even
						// if later steps throw.
						this.SetResponseStatus(this.client.StatusLine);

						var fromDownloadStream = downloadStream.ToArray();
						// When the download stream stays empty, the component's transferred bytes
						// are used instead, if there are any.
						if (fromDownloadStream.Length == 0 && this.client.TransferredDataB != null && this.client.TransferredDataB.Length > 0)
						{
							this.SetDownloadedData(this.client.TransferredDataB);
						}
						else
						{
							this.SetDownloadedData(fromDownloadStream);
						}

						foreach (var currentCookie in this.client.Cookies)
						{
							// Only reply cookies with name, path and domain are kept, since the
							// Cookie constructor used here needs all of them.
							if (!string.IsNullOrEmpty(currentCookie.Name) && !string.IsNullOrEmpty(currentCookie.Path) && !string.IsNullOrEmpty(currentCookie.Domain))
							{
								this.cookies.Add(new Cookie(currentCookie.Name, currentCookie.Value, currentCookie.Path, currentCookie.Domain));
							}
						}
					}
					catch (Exception)
					{
						// Trap the response status at this point the Download and Upload should have completed.
						this.SetResponseStatus(this.client.StatusLine);

						// A failed call still returns a response if body bytes came back, so error
						// pages can be read; with no body the original exception is rethrown.
						if (this.client.TransferredDataB != null && this.client.TransferredDataB.Length > 0)
						{
							this.SetDownloadedData(this.client.TransferredDataB);
						}
						else
						{
							throw;
						}
					}
				}

				// The upload stream is disposed only on success; when the catch rethrows, this
				// step is skipped.
				if (uploadStream != null)
				{
					uploadStream.Dispose();
				}

				// The response reads its body from this request's DownloadedData, so a later
				// GetResponse on the same request changes what an older response returns.
				return new Tls12WebResponse(this.client, this);
			}
		}

		/// <summary>
		/// Reset/Set the request URI.
		/// </summary>
		/// <param name="uri">The uri.</param>
		public void ResetSetUri(Uri uri)
		{
			// Only URI, headers, length and method are reset; cookies, credentials, proxy and
			// component settings carry over.
			this.uri = uri;
			this.headers = new WebHeaderCollection();
			this.contentLength = 0;
			this.method = "GET";
		}

		/// <summary>
		/// Sets the configuration value using the given key
		/// </summary>
		/// <param name="key">The configuration key.</param>
		/// <param name="value">The configuration value.</param>
		public void SetConfigValue(string key, string value)
		{
			// Key and value are joined as "key=value" with no escaping, so an "=" in the key
			// changes which setting is written.
			this.client.Config(string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}={1}", key, value));
		}

		/// <summary>
		/// Releases unmanaged and - optionally - managed resources.
		/// </summary>
		/// <param name="disposing">if set to <c>true</c> [disposing].</param>
		protected virtual void Dispose(bool disposing)
		{
			// The finalizer path does nothing; the component is released only by an explicit
			// Dispose.
			if (!disposing)
			{
				return;
			}

			if (this.requestStream != null)
			{
				// Disposing the request stream also captures its bytes into Data() if that had not
				// yet happened.
				this.requestStream.Dispose();
			}

			if (this.client != null)
			{
				this.client.Dispose();
			}
		}

		/// <summary>
		/// When implemented in a derived class, populates the specified System.Runtime.Serialization.SerializationInfo
		/// with the data needed to serialize the target object.
		/// </summary>
		/// <param name="serializationInfo">The serialization info.</param>
		/// <param name="streamingContext">The streaming context.</param>
		/// <exception cref="System.ArgumentNullException"><paramref name="serializationInfo" /> was null</exception>
		protected override void GetObjectData(SerializationInfo serializationInfo, StreamingContext streamingContext)
		{
			if (serializationInfo == null)
			{
				throw new ArgumentNullException("serializationInfo");
			}

			serializationInfo.AddValue("Headers", this.Headers, typeof(WebHeaderCollection));
			serializationInfo.AddValue("RequestUri", this.uri, typeof(Uri));
			serializationInfo.AddValue("ContentLength", this.ContentLength);
			serializationInfo.AddValue("ContentType", this.ContentType);
			serializationInfo.AddValue("UseIPv6", this.UseIPv6);
			serializationInfo.AddValue("UseChunkedEncoding", this.UseChunkedEncoding);
			serializationInfo.AddValue("ChunkSize", this.ChunkSize);
			serializationInfo.AddValue("GetOn302Redirect", this.GetOn302Redirect);
			serializationInfo.AddValue("ReuseSslSession", this.ReuseSslSession);
			// FollowRedirects is written as the enum but read back with GetInt32, which converts
			// it through the formatter.
			serializationInfo.AddValue("FollowRedirects", this.FollowRedirects);
			serializationInfo.AddValue("UserAgent", this.UserAgent);
			serializationInfo.AddValue("client.AuthScheme", this.AuthScheme, typeof(nsoftware.IPWorksSSL.HttpsAuthSchemes));
			serializationInfo.AddValue("Proxy", this.Proxy, typeof(WebProxy));
			serializationInfo.AddValue("Timeout", this.Timeout);
			// This key is not read by the deserializing constructor, which takes "ContentType".
			serializationInfo.AddValue("Content-Type", this.ContentType);
			serializationInfo.AddValue("method", this.method);
			serializationInfo.AddValue("connectionGroup", this.ConnectionGroupName);
			serializationInfo.AddValue("credentials", this.Credentials, typeof(ICredentials));
			serializationInfo.AddValue("useDefaultCredentials", this.UseDefaultCredentials);
			serializationInfo.AddValue("preAuthenticate", this.PreAuthenticate);
			base.GetObjectData(serializationInfo, streamingContext);
		}

		/// <summary>
		/// Called when [SSL server authentication].
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="nsoftware.IPWorksSSL.HttpsSSLServerAuthenticationEventArgs"/> instance containing the event data.</param>
		private static void OnSSLServerAuthentication(object sender, nsoftware.IPWorksSSL.HttpsSSLServerAuthenticationEventArgs e)
		{
			if (!e.Accept)
			{
				// A certificate the component rejects ends the call with an exception carrying its
				// status text.
				throw new Tls12CertificateStatusException(e.Status);
			}
		}

		private static string GetFullyQualifiedUserName(NetworkCredential credential)
		{
			if (string.IsNullOrEmpty(credential.Domain))
			{
				return credential.UserName;
			}

			return string.Format(System.Globalization.CultureInfo.InvariantCulture, @"{0}\{1}", credential.Domain, credential.UserName);
		}

		private static WebProxy ConvertToWebProxy(nsoftware.IPWorksSSL.Proxy proxy)
		{
			if (string.IsNullOrEmpty(proxy.Server))
			{
				return null;
			}

			var webProxy = new WebProxy(proxy.Server, proxy.Port);
			if (proxy.User.Contains(@"\"))
			{
				var username = proxy.User.Split('\\');
				webProxy.Credentials = new NetworkCredential(username[0], proxy.Password, username[1]);
			}
			else
			{
				webProxy.Credentials = new NetworkCredential(proxy.User, proxy.Password);
			}

			return webProxy;
		}

		private nsoftware.IPWorksSSL.Proxy ConvertToIpWorksSslProxy(WebProxy webProxy)
		{
			if (webProxy == null)
			{
				return new nsoftware.IPWorksSSL.Proxy();
			}

			// Any credentials must be a NetworkCredential and the proxy must have an address, or
			// this throws.
			var creds = (NetworkCredential)webProxy.Credentials;
			var proxy = new nsoftware.IPWorksSSL.Proxy
			{
				AuthScheme = (nsoftware.IPWorksSSL.HttpsAuthSchemes)this.ProxyAuthenticationScheme,
				User = creds != null ? GetFullyQualifiedUserName(creds) : string.Empty,
				Password = creds != null ? creds.Password : string.Empty,
				Server = webProxy.Address.Host,
				Port = webProxy.Address.Port
			};

			return proxy;
		}

		/// <summary>
		/// Start the request.
		/// </summary>
		/// <param name="state">The state.</param>
		private void StartRequest(object state)
		{
			var stateResult = (AsyncResult<Stream>)state;

			try
			{
				// The stream is only created here; nothing is sent until GetResponse.
				var stream = this.GetRequestStream();
				stateResult.SetAsCompleted(stream, false);
			}
			catch (Exception exception)
			{
				stateResult.SetAsCompleted(exception, false);
			}
		}

		/// <summary>
		/// Gets the asynchronous web response.
		/// </summary>
		/// <param name="state">The web AsyncResult.</param>
		private void GetAsyncWebResponse(object state)
		{
			var stateResult = (AsyncResult<WebResponse>)state;

			try
			{
				var response = this.GetResponse();
				stateResult.SetAsCompleted(response, false);
			}
			catch (Exception exception)
			{
				stateResult.SetAsCompleted(exception, false);
			}
		}

		/// <summary>
		/// Set the response status code and status description based on the response
		/// </summary>
		/// <param name="statusLine">Full status line of response.</param>
		private void SetResponseStatus(string statusLine)
		{
			// An empty status line leaves LastStatus and LastStatusMessage at their previous
			// values.
			if (string.IsNullOrEmpty(statusLine))
			{
				return;
			}

			// Pattern to capture the response status and the message attached
			var _statusPattern = new Regex(@"\w+\/[0-9]\.[0-9] ([0-9]{3}) {0,}(.{0,})");
			// For "HTTP/1.1 404 Not Found", group 1 is "404" and group 2 is "Not Found".
			Match m = _statusPattern.Match(statusLine);
			if (m.Success)
			{
				// Status and Message were matched
				this.SetLastStatus(int.Parse(m.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture));
				this.SetLastStatusMessage(m.Groups[2].Value);
			}
			else
			{
				// Fall-back
				string[] parts = statusLine.Split(' ');
				// Without a regex match the line is split on spaces; the second word must be the
				// code, and only the third word becomes the message.
				this.SetLastStatus(int.Parse(parts[1], System.Globalization.CultureInfo.InvariantCulture));
				this.SetLastStatusMessage(parts[2]);
			}
		}

		/// <summary>
		/// Keeps a copy of its contents when disposed, so the bytes can still be read after the
		/// caller closes the stream.
		/// </summary>
		private sealed class RequestMemoryStream : MemoryStream
		{
			private byte[] data;

			public byte[] Data()
			{
				return this.data;
			}

			private void SetData(byte[] c)
			{
				this.data = c;
			}

			protected override void Dispose(bool disposing)
			{
				// The copy is taken before base disposal, since the buffer is not readable
				// afterward.
				this.SetData(this.ToArray());
				base.Dispose(disposing);
			}
		}
	}
}
