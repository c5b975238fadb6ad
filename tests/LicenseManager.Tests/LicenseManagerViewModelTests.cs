using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading;
using System.Windows;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using LicenseManager.Models;
using LicenseManager.ViewModel;
using Xunit;

namespace LicenseManager.Tests
{
    public class LicenseManagerViewModelTests
    {
        private static readonly Uri ClosedService = new Uri("http://127.0.0.1:" + FreePort() + "/api/appservice.asmx");

        static LicenseManagerViewModelTests()
        {
            ClientLicenseManager.CreateInstance(new LocalConstants(), true);
        }

        [Fact]
        public void LoadListsTheInstalledLicences()
        {
            var dialogs = new RecordingDialogs();
            var viewModel = new LicenseManagerViewModel(Guid.NewGuid(), new InlineDispatcher(), dialogs);

            viewModel.Load();

            Assert.True(SpinWait.SpinUntil(() => !viewModel.IsBusy, 30000));
            Assert.Empty(viewModel.AvailableLicenses);
            Assert.Empty(dialogs.Shown);
        }

        [Fact]
        public void DeactivatingAKeyThatIsNotValidReportsTheError()
        {
            var dialogs = new RecordingDialogs();
            var viewModel = new LicenseManagerViewModel(Guid.NewGuid(), new InlineDispatcher(), dialogs);
            var bundle = new LicenseBundleModel(new LicenseDetails(DateTime.Today, new Organization("Test"),
                new AppLicense("ZZTEST", "Test", "Standard", new FileVersion("1.0")), "NOT-A-KEY", false, null, DateTime.Today));

            viewModel.DeactivateLicenseCommand.Execute(bundle);

            Assert.True(SpinWait.SpinUntil(() => dialogs.Shown.Count == 2 && !viewModel.IsBusy, 30000));
            Assert.Equal("yes/no: Are you sure that you want to deactivate NOT-A-KEY?", dialogs.Shown[0]);
            Assert.Equal("exception: deactivating license: The license key was invalid", dialogs.Shown[1]);
        }

        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        private sealed class InlineDispatcher : IDispatcher
        {
            public void BeginInvoke(Action action) { action(); }
            public void Invoke(Action action) { action(); }
        }

        /// <summary>Answers Yes to every question and records what was shown.</summary>
        private sealed class RecordingDialogs : IExtendedDialogProvider
        {
            public readonly List<string> Shown = new List<string>();
            public T ApplyOwner<T>(T window) where T : Window { return window; }
            public bool GetFolder(out string folderName, string description, string @default) { folderName = null; return false; }
            public bool GetOpenFileName(out string fileName, string extension, string filter, string title, string initialFolder) { fileName = null; return false; }
            public bool GetSaveFileName(out string fileName, string extension, string filter, string title, string @default, string initialFolder) { fileName = null; return false; }
            public void ShowError(string instruction, string content) { Shown.Add("error: " + content); }
            public void ShowInfo(string instruction, string content) { Shown.Add("info: " + content); }
            public void ShowWarning(string instruction, string content) { Shown.Add("warning: " + content); }
            public bool ShowYesNo(DialogType type, string instruction, string content) { Shown.Add("yes/no: " + content); return true; }
            public void ShowException(Exception sourceException, string attemptedOperation, bool isExpected, Assembly callingAssembly)
            {
                Shown.Add("exception: " + attemptedOperation + ": " + sourceException.Message);
            }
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
