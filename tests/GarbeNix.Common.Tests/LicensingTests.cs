using System;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;
using Xunit;

namespace GarbeNix.Common.Tests
{
    /// <summary>
    /// The licensing client against a service address on this machine where nothing listens: every
    /// check must refuse.
    /// </summary>
    public class LicensingTests
    {
        private static readonly Uri ClosedService = new Uri("http://127.0.0.1:" + FreePort() + "/api/appservice.asmx");

        static LicensingTests()
        {
            ClientLicenseManager.CreateInstance(new LocalConstants(), true);
        }

        [Fact]
        public void GetLicense_ForUnlicensedCode_ReportsNoLicence()
        {
            Assert.Null(ClientLicenseManager.Instance.GetLicense("ZZTEST", new FileVersion("1.0")));
            Assert.False(ClientLicenseManager.IsAnyApplicationCodeLicensed(false, "ZZTEST"));
            Assert.Throws<LicenseException>(() => ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(false, "ZZTEST"));
        }

        [Fact]
        public void Deactivate_WhenServiceUnreachable_ReturnsFalse()
        {
            Assert.False(ClientLicenseManager.Instance.Deactivate("ZZTEST"));
        }

        [Fact]
        public void Activation_WhenServiceUnreachable_IsServiceUnavailable()
        {
            using (var proxy = new AppServicesProxy { Url = ClosedService.OriginalString })
            {
                var request = new ActivationRequest("ABCD-EFGH", EnvironmentInterrogator.Instance.Fingerprint, "test");
                Assert.Equal(ActivationResult.ServiceUnavailable, proxy.PerformActivation(request).Result);
            }
        }

        [Fact]
        public void UpdateCheck_WhenServiceUnreachable_ThrowsWithServiceUnavailable()
        {
            using (var advisor = new UpdateAdvisor())
            {
                var error = Assert.Throws<UpdateAdvisorException>(() => advisor.CheckForUpdates(new AppDetails[0]));
                Assert.Equal(AdvisorResult.ServiceUnavailable, error.Result);
            }
        }

        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>Service addresses on this machine; a throwaway public key that signs nothing.</summary>
        private sealed class LocalConstants : SoftSecureConstants
        {
            private static readonly string PublicKey = new RSACryptoServiceProvider(1024).ToXmlString(false);

            public override string AccountServicesClientId { get { return "test"; } }
            public override string AccountServicesClientSecret { get { return "test"; } }
            public override string AccountServicesScopeId { get { return "test"; } }
            public override Uri AccountServicesUrl { get { return ClosedService; } }
            public override Uri AppServicesUrl { get { return ClosedService; } }
            public override string LicenseBlockPassword { get { return "test"; } }
            public override string LicenseBlockSalt { get { return "test-salt"; } }
            public override string LicensePublicKeyXml { get { return PublicKey; } }
        }
    }
}
