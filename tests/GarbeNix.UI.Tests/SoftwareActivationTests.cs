using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.UI.SoftSecure;
using Xunit;

namespace GarbeNix.UI.Tests
{
    public class SoftwareActivationTests
    {
        [Fact]
        public void LicenseSoftwareFormOpensOnTheChoiceOfActivationMethod()
        {
            using (var form = new LicenseSoftware())
            {
                form.Show();
                Application.DoEvents();

                Assert.True(form.Visible);
                var notebook = (PagedContainers.NotebookControl)ModalDialog.Find(form, c => c is PagedContainers.NotebookControl);
                Assert.Equal(0, notebook.ActivePageIndex);
                form.Close();
            }
        }

        /// <summary>
        /// The account sign-in that SoftwareActivationViewModel.UserActivation runs on its worker
        /// thread (the view model itself needs WPF's IDialogProvider, which Mono cannot load).
        /// </summary>
        [Fact]
        public void AccountSignInIsRefusedByTheTokenService()
        {
            using (var server = new RefusingTokenServer())
            {
                ClientLicenseManager.CreateInstance(new LocalConstants(server.BaseAddress), true);
                IClientLicenseManager manager = ClientLicenseManager.Instance;
                string endpoint = manager.Constants.AccountServicesUrl.OriginalString + "connect/token";

                TokenResponse response = new TokenProvider().GetTokenResponse(endpoint, "someone@example.org", "wrong", manager);

                Assert.True(response.IsError);
                Assert.Null(response.AccessToken);
                Assert.Contains("400", response.HttpErrorReason);
                Assert.Equal("password", server.GrantType);
                Assert.Equal("Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes("test-client:test-secret")), server.Authorization);
            }
        }

        /// <summary>
        /// Constants of a licence service on this machine; the key is a fresh public key that
        /// signs nothing.
        /// </summary>
        private sealed class LocalConstants : SoftSecureConstants
        {
            private readonly Uri _accountServices;
            private readonly string _publicKey;

            public LocalConstants(Uri accountServices)
            {
                _accountServices = accountServices;
                using (var rsa = new RSACryptoServiceProvider(1024))
                {
                    _publicKey = rsa.ToXmlString(false);
                }
            }

            public override string AccountServicesClientId { get { return "test-client"; } }
            public override string AccountServicesClientSecret { get { return "test-secret"; } }
            public override string AccountServicesScopeId { get { return "activation"; } }
            public override Uri AccountServicesUrl { get { return _accountServices; } }
            public override Uri AppServicesUrl { get { return new Uri(_accountServices, "apps"); } }
            public override string LicenseBlockPassword { get { return "test"; } }
            public override string LicenseBlockSalt { get { return "test"; } }
            public override string LicensePublicKeyXml { get { return _publicKey; } }
        }

        /// <summary>
        /// An account service that refuses every sign-in: 400 with invalid_grant.
        /// </summary>
        private sealed class RefusingTokenServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Thread _thread;

            public RefusingTokenServer()
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                BaseAddress = new Uri("http://127.0.0.1:" + port + "/auth/");
                _listener.Prefixes.Add(BaseAddress.ToString());
                _listener.Start();
                _thread = new Thread(Serve) { IsBackground = true };
                _thread.Start();
            }

            public Uri BaseAddress { get; private set; }

            public string Authorization { get; private set; }

            public string GrantType { get; private set; }

            public void Dispose()
            {
                _listener.Close();
            }

            private void Serve()
            {
                try
                {
                    while (true)
                    {
                        HttpListenerContext context = _listener.GetContext();
                        string body;
                        using (var reader = new System.IO.StreamReader(context.Request.InputStream, Encoding.UTF8))
                        {
                            body = reader.ReadToEnd();
                        }

                        if (context.Request.Url.AbsolutePath.EndsWith("/connect/token", StringComparison.Ordinal))
                        {
                            Authorization = context.Request.Headers["Authorization"];
                            GrantType = body.Split('&').Select(x => x.Split('=')).Where(x => x[0] == "grant_type").Select(x => x[1]).FirstOrDefault();
                        }

                        byte[] answer = Encoding.UTF8.GetBytes("{\"error\":\"invalid_grant\"}");
                        context.Response.StatusCode = 400;
                        context.Response.ContentType = "application/json";
                        context.Response.OutputStream.Write(answer, 0, answer.Length);
                        context.Response.Close();
                    }
                }
                catch (HttpListenerException)
                {
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }
    }
}
