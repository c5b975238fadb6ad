using System;
using System.Linq;
using System.Net;
using Microsoft.Win32;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Rest 
{
    /// <summary>
    /// Used to abstract out the System.Net.TlsHttpWebRequest and .Net 4.5 attribute.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2240:ImplementISerializableCorrectly")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2229:ImplementSerializationConstructors")]
    public class RequestWrapper : WebRequest
    {
        /// <summary>
        /// Set only when the registry reports a .NET 4.5 or later release; otherwise null, and
        /// every member then routes to _tlsRequest.
        /// </summary>
        private readonly HttpWebRequest _webRequest;

        /// <summary>
        /// Set only on the fallback path; exactly one of the two request fields is non-null, and
        /// each member tests this one first.
        /// </summary>
        private readonly Tls12WebRequest _tlsRequest;

        private const string AcceptHeader = "Accept";
        private const string ExpectHeader = "Expect";
        private const string HostHeader = "Host";
        private const string RefererHeader = "Referer";
        /// <summary>
        /// Header lookups on the fallback path are by this exact spelling, so a value stored under
        /// another spelling is not seen by the property getters.
        /// </summary>
        private const string TransferEncodingHeader = "Transfer-encoding";
        private const string RangeHeader = "Range";

        /// <summary>
        /// Creates a new instance of the RequestWrapper type.
        /// </summary>
        /// <param name="uri">The requested URI.</param>
        public RequestWrapper(Uri uri)
        {
            // The check decides for the lifetime of the instance which request type does the work;
            // the choice is never revisited.
            if (IsNet45Installed())
            {
                // The as-cast leaves the field null for a non-HTTP scheme, and later members would
                // then throw a NullReferenceException.
                _webRequest = Create(uri) as HttpWebRequest;
            }
            else
            {
                // Tls12WebRequestCreate is used on runtimes without a 4.5 release so that the
                // request still has a TLS-capable path.
                _tlsRequest = new Tls12WebRequestCreate().Create(uri) as Tls12WebRequest;
            }
        }

        /// <summary>
        /// Gets/Sets the transfer encoding header.
        /// </summary>
        public string TransferEncoding
        {
            // On the fallback path the value is a raw header and reads as an empty string when
            // absent; on the normal path it comes from HttpWebRequest.TransferEncoding.
            get { return _tlsRequest != null ? 
                _tlsRequest.Headers.AllKeys.Contains(TransferEncodingHeader) ?
                _tlsRequest.Headers[TransferEncodingHeader] : string.Empty : _webRequest.TransferEncoding; }
            set
            {
                if (_tlsRequest != null)
                {
                    if (!_tlsRequest.Headers.AllKeys.Contains(TransferEncodingHeader))
                    {
                        _tlsRequest.Headers.Add(TransferEncodingHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[TransferEncodingHeader] = value;
                    }
                }
                else
                {
                    // An empty or null value leaves SendChunked untouched, so clearing the header
                    // is not possible through this setter.
                    if (string.IsNullOrEmpty(value))
                    {
                        return;
                    }

                    // HttpWebRequest refuses a TransferEncoding value unless SendChunked is
                    // already true, so this must come before the assignment.
                    _webRequest.SendChunked = true;
                    // HttpWebRequest rejects "chunked" as a TransferEncoding value; SendChunked
                    // alone produces it, so the assignment is skipped.
                    if (value.Equals("chunked", StringComparison.OrdinalIgnoreCase))
                    {
                        return;
                    }
                    _webRequest.TransferEncoding = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the referrer header.
        /// </summary>
        public string Referer
        {
            // Same pattern as TransferEncoding: a missing header on the fallback path reads as an
            // empty string rather than null.
            get { return _tlsRequest != null ? 
                _tlsRequest.Headers.AllKeys.Contains(RefererHeader) ?
                _tlsRequest.Headers[RefererHeader] : string.Empty : _webRequest.Referer; }
            set
            {

                if (_tlsRequest != null)
                {
                    // The add-or-replace branch keeps a single Referer entry instead of appending
                    // a second value.
                    if(!_tlsRequest.Headers.AllKeys.Contains(RefererHeader))
                    { 
                        _tlsRequest.Headers.Add(RefererHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[RefererHeader] = value;
                    }
                }
                else
                {
                    _webRequest.Referer = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the host header.
        /// </summary>
        public string Host
        {
            get
            {
                // On the normal path Host comes from the request URI unless overridden, so the two
                // paths can differ when nothing was set.
                return _tlsRequest != null ? _tlsRequest.Headers.AllKeys.Contains(HostHeader) ?          
                    _tlsRequest.Headers[HostHeader] : string.Empty : _webRequest.Host;
            }
            set
            {
                if (_tlsRequest != null)
                {
                    if(!_tlsRequest.Headers.AllKeys.Contains(HostHeader))
                    { 
                        _tlsRequest.Headers.Add(HostHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[HostHeader] = value;
                    }
                }
                else
                {
                    // HttpWebRequest keeps Host as a restricted header, so it can only be set
                    // through this property and not through Headers.
                    _webRequest.Host = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the expect header, used to notify the server that the client has information that needs to be sent.
        /// </summary>
        public string Expect
        {
            get { return _tlsRequest != null ? 
                _tlsRequest.Headers.AllKeys.Contains(ExpectHeader) ?
                _tlsRequest.Headers[ExpectHeader] : string.Empty : _webRequest.Expect; }
            set
            {
                if (_tlsRequest != null)
                {
                    // Add on an existing name would join the values, so an existing Expect entry
                    // is overwritten instead.
                    if(!_tlsRequest.Headers.AllKeys.Contains(ExpectHeader))
                    { 
                        _tlsRequest.Headers.Add(ExpectHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[ExpectHeader] = value;
                    }
                }
                else
                {
                    _webRequest.Expect = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the accept header.
        /// </summary>
        public string Accept
        {
            get { return _tlsRequest != null ? 
                _tlsRequest.Headers.AllKeys.Contains(AcceptHeader) ?
                _tlsRequest.Headers[AcceptHeader] : string.Empty : _webRequest.Accept; }
            set
            {
                if (_tlsRequest != null)
                {
                    // Accept is written as a plain header here because the fallback request
                    // exposes no Accept property.
                    if (!_tlsRequest.Headers.AllKeys.Contains(AcceptHeader))
                    {
                        _tlsRequest.Headers.Add(AcceptHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[AcceptHeader] = value;
                    }
                }
                else
                {
                    _webRequest.Accept = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the range header, in the form unit=from-to with ranges separated by commas.
        /// </summary>
        public string Range
        {
            get { return _tlsRequest != null ? 
                _tlsRequest.Headers.AllKeys.Contains(RangeHeader) ?
                _tlsRequest.Headers[RangeHeader] : string.Empty : _webRequest.Headers[RangeHeader]; }
            set
            {
                if (_tlsRequest != null)
                {
                    if (!_tlsRequest.Headers.AllKeys.Contains(RangeHeader))
                    {
                        _tlsRequest.Headers.Add(RangeHeader, value);
                    }
                    else
                    {
                        _tlsRequest.Headers[RangeHeader] = value;
                    }
                }
                else
                {
                    // HttpWebRequest keeps Range as a restricted header, so each range is added
                    // through AddRange; a range with no start is a suffix of that many units.
                    string[] unitAndRanges = value.Split('=');
                    foreach (string range in unitAndRanges[1].Split(','))
                    {
                        string[] bounds = range.Trim().Split('-');
                        if (bounds[0].Length == 0)
                        {
                            _webRequest.AddRange(unitAndRanges[0].Trim(), -Convert.ToInt64(bounds[1], System.Globalization.CultureInfo.InvariantCulture));
                        }
                        else if (bounds[1].Length == 0)
                        {
                            _webRequest.AddRange(unitAndRanges[0].Trim(), Convert.ToInt64(bounds[0], System.Globalization.CultureInfo.InvariantCulture));
                        }
                        else
                        {
                            _webRequest.AddRange(unitAndRanges[0].Trim(), Convert.ToInt64(bounds[0], System.Globalization.CultureInfo.InvariantCulture),
                                Convert.ToInt64(bounds[1], System.Globalization.CultureInfo.InvariantCulture));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets/Sets the user agent header.
        /// </summary>
        public string UserAgent
        {
            get { return _tlsRequest != null ? _tlsRequest.UserAgent : _webRequest.UserAgent; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.UserAgent = value;
                }
                else
                {
                    _webRequest.UserAgent = value;
                }
            }
        }

        //Method accessor

        /// <summary>
        /// Gets/Sets the HTTP method.
        /// </summary>
        public override string Method
        {
            get { return _tlsRequest != null ? _tlsRequest.Method : _webRequest.Method; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.Method = value;
                }
                else
                {
                    _webRequest.Method = value;
                }
            }
        }

        //ContentType getter and setter
        /// <summary>
        /// Gets/Sets the content type header.
        /// </summary>
        public override string ContentType
        {
            get { return _tlsRequest != null ? _tlsRequest.ContentType : _webRequest.ContentType; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.ContentType = value;
                }
                else
                {
                    _webRequest.ContentType = value;
                }
            }
        }

        //ConnectionGroupGetter 

        /// <summary>
        /// The name of the Connection group.
        /// </summary>
        public override string ConnectionGroupName
        {
            get { return _tlsRequest != null ? _tlsRequest.ConnectionGroupName : _webRequest.ConnectionGroupName; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.ConnectionGroupName = value;
                }
                else
                {
                    _webRequest.ConnectionGroupName = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the timeout of the request in milliseconds.
        /// </summary>
        public override int Timeout
        {
            get
            {
                // ReSharper disable CA1062
                return _tlsRequest != null ? _tlsRequest.Timeout : _webRequest.Timeout;
                // ReSharper restore CA1062
            }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.Timeout = value;
                }
                else
                {
                    _webRequest.Timeout = value;
                }
            }
        }

        /// <summary>
        /// The URI requested by this instance.
        /// </summary>
        public override Uri RequestUri => _tlsRequest != null ? _tlsRequest.RequestUri : _webRequest.RequestUri;

        /// <summary>
        /// Gets/Sets the length of the content to be sent with the request.
        /// </summary>
        public override long ContentLength
        {
            get { return _tlsRequest != null ? _tlsRequest.ContentLength : _webRequest.ContentLength; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.ContentLength = value;
                }
                else
                {
                    _webRequest.ContentLength = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the value to see if it is a pre-authentication request or not.
        /// </summary>
        public override bool PreAuthenticate
        {
            get { return _tlsRequest != null ? _tlsRequest.PreAuthenticate : _webRequest.PreAuthenticate; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.PreAuthenticate = value;
                }
                else
                {
                    _webRequest.PreAuthenticate = value;
                }
            }
        }


        /// <summary>
        /// Gets/Sets the value so that the default credentials will be used or not.
        /// </summary>
        public override bool UseDefaultCredentials
        {
            get { return _tlsRequest != null ? _tlsRequest.UseDefaultCredentials : _webRequest.UseDefaultCredentials; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.UseDefaultCredentials = value;
                }
                else
                {
                    _webRequest.UseDefaultCredentials = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the proxy to be used.
        /// </summary>
        public override IWebProxy Proxy
        {
            get { return _tlsRequest != null ? _tlsRequest.Proxy : _webRequest.Proxy; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.Proxy = value;
                }
                else
                {
                    _webRequest.Proxy = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the headers to be sent with the Http Request.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public override WebHeaderCollection Headers
        {
            // Returns the live collection of the active request, so changes made through it apply
            // directly to the outgoing request.
            get { return _tlsRequest != null ? _tlsRequest.Headers : _webRequest.Headers; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.Headers = value;
                }
                else
                {
                    _webRequest.Headers = value;
                }
            }
        }

        /// <summary>
        /// Gets/Sets the cookie container for this request.
        /// </summary>
        public CookieContainer CookiesContainer
        {
            // The container is shared by reference, so cookies received are written into the same
            // object the caller passed in.
            get { return _tlsRequest != null ? _tlsRequest.CookieContainer : _webRequest.CookieContainer; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.CookieContainer = value;
                }
                else
                {
                    _webRequest.CookieContainer = value;
                }
            }
        }

        //Credentials getters and setter. 

        /// <summary>
        /// Gets/Sets the credentials to be used with the request.
        /// </summary>
        public override ICredentials Credentials
        {
            get { return _tlsRequest != null ? _tlsRequest.Credentials : _webRequest.Credentials; }
            set
            {
                if (_tlsRequest != null)
                {
                    _tlsRequest.Credentials = value;
                }
                else
                {
                    _webRequest.Credentials = value;
                }
            }
        }

        /// <summary>
        /// Sets the proxy authentication scheme.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1044:PropertiesShouldNotBeWriteOnly")]
        public AuthorizationScheme ProxyAuthenticationScheme
        {
            set
            {
                // Only the fallback request takes a scheme; on the normal path this assignment has
                // no effect.
                if (_tlsRequest != null)
                {
                    _tlsRequest.ProxyAuthenticationScheme = value;
                }
            }
        }

        /// <summary>
        /// Gets the last HTTP status of the request.
        /// </summary>
        public int LastStatus { get; set; }

        /// <summary>
        /// Gets the last HTTP Status message.
        /// </summary>
        public string LastStatusMessage { get; set; }

        //GetRequestStream() method
        /// <summary>
        /// Gets the stream created by this request instance.
        /// </summary>
        /// <returns>The stream that is sent with this WebRequest.</returns>
        public override System.IO.Stream GetRequestStream()
        {
            return _tlsRequest != null ? _tlsRequest.GetRequestStream() : _webRequest.GetRequestStream();
        }

        //GetResponse() methods
        /// <summary>
        /// Blocking call that returns response for a previously dispatched asynchronous request.
        /// </summary>
        /// <returns>A WebResponse instance containing the response from a previously dispatched asynchronous request.</returns>
        public override WebResponse GetResponse()
        {
            // Stays null only if an exception escapes; every returned path sets it.
            WebResponse webresponse = null;
            try
            {
                webresponse = _tlsRequest != null ? _tlsRequest.GetResponse() : _webRequest.GetResponse();
                // Success is recorded as 200 whatever the real 2xx code was, because a non-error
                // response is not inspected.
                LastStatus = 200;
                LastStatusMessage = "OK";
            }
            catch (WebException exception)
            {
                // An HTTP error (for example a 404) is turned into a normal return carrying the
                // error response, so callers read the body and check LastStatus instead of
                // catching.
                if (exception.Response is HttpWebResponse response)
                {
                    LastStatus = (int)response.StatusCode;
                    LastStatusMessage = response.StatusDescription;
                    webresponse = response;
                }
                else
                {
                    // Failures without an HTTP response, such as a timeout or DNS failure, still
                    // propagate to the caller.
                    throw;
                }
            }
            finally
            {
                // On the fallback path the status recorded by the inner request replaces the
                // values set above, including on a rethrow.
                if (_tlsRequest != null)
                {
                    LastStatus = _tlsRequest.LastStatus;
                    LastStatusMessage = _tlsRequest.LastStatusMessage;
                }
            }
            return webresponse;
        }

        //BeginGetResponse
        /// <summary>
        /// Begins an asynchronous request for a remote resource.
        /// </summary>
        /// <param name="callback">A callback function that is invoked when the remote resource is available.</param>
        /// <param name="state">State information for the request.</param>
        /// <returns>An IAsyncResult that the callback can use to retrieve the response.</returns>
        public override IAsyncResult BeginGetResponse(AsyncCallback callback, object state)
        {
            return _tlsRequest != null ? _tlsRequest.BeginGetResponse(callback, state) : _webRequest.BeginGetResponse(callback, state);
        }


        //EndGetResponse
        /// <summary>
        /// Returns the WebResponse instance for a previously dispatched asynchronous request.
        /// </summary>
        /// <param name="asyncResult">The pending request that was returned by the call to the BeginGetResponse(AsyncCallback, object) method.</param>
        /// <returns>A WebResponse instance that contains the response from a previously dispatched asynchronous request.</returns>
        public override WebResponse EndGetResponse(IAsyncResult asyncResult)
        {
            return _tlsRequest != null ? _tlsRequest.EndGetResponse(asyncResult) : _webRequest.EndGetResponse(asyncResult);
        }

        //BeginGetRequestStream
        /// <summary>
        /// Begins an asynchronous request for a remote resource.
        /// </summary>
        /// <param name="callback">A callback function that is invoked when the remote resource is available.</param>
        /// <param name="state">State information for the request.</param>
        /// <returns>An IAsyncResult that the callback can use to retrieve the response.</returns>
        /// <exception cref="System.InvalidOperationException">(Inherited from WebRequest.) An asynchronous request is already in progress for this instance.</exception><filterpriority>2</filterpriority>
        public override IAsyncResult BeginGetRequestStream(AsyncCallback callback, object state)
        {
            return _tlsRequest != null ? _tlsRequest.BeginGetRequestStream(callback, state) : _webRequest.BeginGetRequestStream(callback, state);
        }



        //EndGetRequestStream
        /// <summary>
        /// Returns the request Stream instance for a previously dispatched asynchronous request.
        /// </summary>
        /// <param name="asyncResult">The pending request that was returned by the call to the BeginGetRequestStream(AsyncCallback, object) method.</param>
        /// <returns>A Stream instance that contains the response from a previously dispatched asynchronous request.</returns>
        /// <exception cref="System.ArgumentNullException">(Inherited from WebRequest.) asyncResult is null</exception><exception cref="System.InvalidOperationException">(Inherited from WebRequest.) asyncResult did not originate from the <see cref="BeginGetRequestStream"/> method on the current WebRequest.</exception><exception cref="System.ArgumentException">(Inherited from WebRequest.) This method cannot be called because the asynchronous operation has already ended.</exception><filterpriority>2</filterpriority>
        public override System.IO.Stream EndGetRequestStream(IAsyncResult asyncResult)
        {
            return _tlsRequest != null ? _tlsRequest.EndGetRequestStream(asyncResult) : _webRequest.EndGetRequestStream(asyncResult);
        }

        //Abort
        /// <summary>
        /// Cancels an asynchronous request to an Internet resource.
        /// </summary>
        public override void Abort()
        {
            if (_tlsRequest != null)
            {
                _tlsRequest.Abort();
                return;
            }
            _webRequest.Abort();
        }

        //Private Helper method
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        private static bool IsNet45Installed()
        {
            // The 32-bit registry view is read whatever the process bitness, so the same key is
            // found from 32-bit and 64-bit processes.
            using (RegistryKey regkey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                .OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"))
            {
                // ReSharper disable once PossibleNullReferenceException
                return Convert.ToInt32(regkey.GetValue("Release"), System.Globalization.CultureInfo.InvariantCulture) > 0;
            }
        }
    }
}
