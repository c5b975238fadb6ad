// Stand-in for nsoftware.IPWorksSSL.Https (IPWorks SSL HTTPS component), written from the calls in
// GarbeNix.Common Tls12WebRequest/Tls12WebResponse. It hands the request on to System.Net.HttpWebRequest.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Security;

namespace nsoftware.IPWorksSSL
{
    public class Https : IDisposable
    {
        private readonly Dictionary<string, string> config = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "FollowRedirects", "0" },
            { "GetOn302Redirect", "false" },
            { "ReuseSslSession", "false" },
            { "UseIPv6", "false" },
            { "UseChunkedEncoding", "false" },
            { "ChunkSize", "0" },
            { "UserAgent", "" },
        };

        private Stream uploadStream;
        private Stream downloadStream;

        public Https()
        {
            Cookies = new List<HTTPCookie>();
            ParsedHeaders = new List<Header>();
            Proxy = new Proxy();
            Timeout = 60;
            HTTPMethod = "GET";
        }

        public event EventHandler<HttpsSSLServerAuthenticationEventArgs> OnSSLServerAuthentication;

        public string RuntimeLicense { get; set; }
        public HttpsAuthSchemes AuthScheme { get; set; }
        public Proxy Proxy { get; set; }
        /// <summary>Timeout in seconds; 0 means wait without limit.</summary>
        public int Timeout { get; set; }
        public string ContentType { get; set; }
        public List<HTTPCookie> Cookies { get; private set; }
        public string User { get; set; }
        public string Password { get; set; }
        public string OtherHeaders { get; set; }
        public string HTTPMethod { get; set; }
        public string StatusLine { get; private set; }
        public byte[] TransferredDataB { get; private set; }
        public List<Header> ParsedHeaders { get; private set; }

        /// <summary>"Key=Value" sets a setting and returns ""; "Key" returns the setting's value.</summary>
        public string Config(string configurationString)
        {
            var eq = configurationString.IndexOf('=');
            if (eq < 0)
            {
                string value;
                return config.TryGetValue(configurationString.Trim(), out value) ? value : string.Empty;
            }

            var key = configurationString.Substring(0, eq).Trim();
            var setting = configurationString.Substring(eq + 1).Trim();
            if (key.Equals("FollowRedirects", StringComparison.OrdinalIgnoreCase))
            {
                bool flag;
                if (bool.TryParse(setting, out flag))
                    setting = flag ? "1" : "0";
            }

            config[key] = setting;
            return string.Empty;
        }

        public void SetUploadStream(Stream stream) { uploadStream = stream; }

        public void SetDownloadStream(Stream stream) { downloadStream = stream; }

        public void Get(string url) { Send(url, "GET"); }

        public void Post(string url) { Send(url, string.IsNullOrEmpty(HTTPMethod) ? "POST" : HTTPMethod); }

        private void Send(string url, string method)
        {
            StatusLine = string.Empty;
            TransferredDataB = new byte[0];
            ParsedHeaders.Clear();

            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method;
            request.Timeout = Timeout <= 0 ? System.Threading.Timeout.Infinite : Timeout * 1000;
            var follow = config["FollowRedirects"];
            request.AllowAutoRedirect = follow == "1" || follow == "2";
            if (!string.IsNullOrEmpty(config["UserAgent"]))
                request.UserAgent = config["UserAgent"];
            if (config["UseChunkedEncoding"].Equals("true", StringComparison.OrdinalIgnoreCase))
                request.SendChunked = true;
            request.ServerCertificateValidationCallback = ValidateServerCertificate;
            if (!string.IsNullOrEmpty(ContentType))
                request.ContentType = ContentType;

            if (!string.IsNullOrEmpty(User))
            {
                var parts = User.Split('\\');
                var credential = parts.Length == 2 ? new NetworkCredential(parts[1], Password, parts[0]) : new NetworkCredential(User, Password);
                request.Credentials = credential;
            }

            if (Proxy != null && !string.IsNullOrEmpty(Proxy.Server))
            {
                var webProxy = new WebProxy(Proxy.Server, Proxy.Port);
                if (!string.IsNullOrEmpty(Proxy.User))
                    webProxy.Credentials = new NetworkCredential(Proxy.User, Proxy.Password);
                request.Proxy = webProxy;
            }

            if (!string.IsNullOrEmpty(OtherHeaders))
            {
                foreach (var line in OtherHeaders.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
                {
                    var colon = line.IndexOf(':');
                    if (colon > 0)
                        SetHeader(request, line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim());
                }
            }

            var container = new CookieContainer();
            request.CookieContainer = container;
            foreach (var cookie in Cookies)
                container.Add(request.RequestUri, new Cookie(cookie.Name, cookie.Value));

            if (uploadStream != null)
            {
                uploadStream.Position = 0;
                using (var body = request.GetRequestStream())
                    uploadStream.CopyTo(body);
            }
            else if (!method.Equals("GET", StringComparison.OrdinalIgnoreCase) && !method.Equals("HEAD", StringComparison.OrdinalIgnoreCase))
            {
                request.ContentLength = 0;
            }

            HttpWebResponse response;
            WebException failure = null;
            try
            {
                response = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex) when (ex.Response is HttpWebResponse)
            {
                response = (HttpWebResponse)ex.Response;
                failure = ex;
            }

            using (response)
            {
                StatusLine = string.Format(CultureInfo.InvariantCulture, "HTTP/{0} {1} {2}", response.ProtocolVersion, (int)response.StatusCode, response.StatusDescription);
                foreach (var key in response.Headers.AllKeys)
                    ParsedHeaders.Add(new Header(key, response.Headers[key]));

                using (var body = response.GetResponseStream())
                using (var buffer = new MemoryStream())
                {
                    if (body != null)
                        body.CopyTo(buffer);
                    TransferredDataB = buffer.ToArray();
                }

                if (downloadStream != null)
                    downloadStream.Write(TransferredDataB, 0, TransferredDataB.Length);

                Cookies.Clear();
                foreach (Cookie cookie in container.GetCookies(response.ResponseUri))
                    Cookies.Add(new HTTPCookie(cookie.Name, cookie.Value) { Path = cookie.Path, Domain = cookie.Domain });
            }

            if (failure != null || (int)response.StatusCode >= 300)
                throw new IPWorksSSLException((int)response.StatusCode, StatusLine, failure);
        }

        private static void SetHeader(HttpWebRequest request, string name, string value)
        {
            switch (name.ToLowerInvariant())
            {
                case "accept": request.Accept = value; break;
                case "content-type": request.ContentType = value; break;
                case "user-agent": request.UserAgent = value; break;
                case "referer": request.Referer = value; break;
                case "content-length": request.ContentLength = long.Parse(value, CultureInfo.InvariantCulture); break;
                case "connection": if (value.Equals("keep-alive", StringComparison.OrdinalIgnoreCase)) request.KeepAlive = true; else request.Connection = value; break;
                case "expect": request.Expect = value; break;
                case "host": request.Host = value; break;
                case "if-modified-since": request.IfModifiedSince = DateTime.Parse(value, CultureInfo.InvariantCulture); break;
                case "transfer-encoding": request.SendChunked = true; break;
                default: request.Headers[name] = value; break;
            }
        }

        private bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate,
            System.Security.Cryptography.X509Certificates.X509Chain chain, SslPolicyErrors errors)
        {
            var args = new HttpsSSLServerAuthenticationEventArgs(errors == SslPolicyErrors.None, errors == SslPolicyErrors.None ? "OK" : errors.ToString());
            var handler = OnSSLServerAuthentication;
            if (handler != null)
                handler(this, args);
            return args.Accept;
        }

        public void Dispose()
        {
        }
    }

    public class HttpsSSLServerAuthenticationEventArgs : EventArgs
    {
        public HttpsSSLServerAuthenticationEventArgs(bool accept, string status)
        {
            Accept = accept;
            Status = status;
        }

        public bool Accept { get; set; }
        public string Status { get; private set; }
    }

    public class HTTPCookie
    {
        public HTTPCookie(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        public string Value { get; set; }
        public string Path { get; set; }
        public string Domain { get; set; }
    }

    public class Header
    {
        public Header(string field, string value)
        {
            Field = field;
            Value = value;
        }

        public string Field { get; set; }
        public string Value { get; set; }
    }

    public class Proxy
    {
        public Proxy()
        {
            User = string.Empty;
            Password = string.Empty;
        }

        public HttpsAuthSchemes AuthScheme { get; set; }
        public string Server { get; set; }
        public int Port { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
    }

    public enum HttpsAuthSchemes
    {
        Basic = 0,
        Digest = 1,
        Proprietary = 2,
        None = 3,
        Ntlm = 4,
        Negotiate = 5,
        OAuth = 6
    }

    public class IPWorksSSLException : Exception
    {
        public IPWorksSSLException(int code, string message, Exception innerException)
            : base(message, innerException)
        {
            Code = code;
        }

        public int Code { get; private set; }
    }
}
