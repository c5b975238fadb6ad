using System;
using System.Collections.Generic;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.ViewModels;
using Xunit;

namespace SsrsMonitoringConsole.Tests
{
    /// <summary>
    /// The console's start under Mono, which has no WPF: App and MainWindow don't load, so the test makes what
    /// they make, in their order (App loads the profile; each tab view's XAML creates its own view model, the
    /// window's code-behind the MainWindowViewModel, whose LoadedCommand runs when the window loads).
    /// </summary>
    public class MonitoringConsoleStartTests
    {
        [Fact]
        public void TheConsoleRestoresTheLastUsedWebServerAndSavesTheProfileOnATabChange()
        {
            // test.runsettings points HOME, and with it the profile's folder, at a temporary folder.
            Assert.EndsWith("SsrsMonitoringConsole.Tests", Environment.GetFolderPath(Environment.SpecialFolder.Personal));
            var other = new Webserver { Alias = "Other", WebserverUri = new Uri("http://localhost:1/ReportServer/ReportService2010.asmx") };
            var lastUsed = new Webserver { Alias = "Last used", WebserverUri = new Uri("http://localhost:2/ReportServer/ReportService2010.asmx") };
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile = new SsrsMonitoringConsoleProfile
            {
                ReportWebServices = new WebserverCollection { other, lastUsed },
                LastUsedLeftWebService = lastUsed.WebserverUri.ToString()
            };
            Assert.True(SsrsMonitoringConsoleProfileManager.Save());
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile = null;
            var sent = new List<WebserverActionMessage>();
            Messenger.Default.Register<WebserverActionMessage>(this, sent.Add);

            SsrsMonitoringConsoleProfileManager.LoadSsrsMonitoringConsoleProfile();
            new ReportingDashboardViewModel();
            var mover = new ReportMoverViewModel();
            var main = new MainWindowViewModel();
            main.LoadedCommand.Execute(null);

            Assert.Equal(lastUsed.WebserverUri, mover.LeftWebserver.WebserverUri);
            Assert.Null(mover.RightWebserver);
            Assert.Contains(sent, m => m.IsLeft && m.Webserver.WebserverUri == lastUsed.WebserverUri);

            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService = other.WebserverUri.ToString();
            main.SelectedTabIndex = 1;
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile = null;
            SsrsMonitoringConsoleProfileManager.LoadSsrsMonitoringConsoleProfile();

            Assert.Equal(other.WebserverUri.ToString(), SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService);
            Messenger.Default.Unregister(this);
        }

        // Deploy needs both servers: with the source server cleared it is disabled, not run against a null server.
        [Fact]
        public void DeployIsDisabledWhileNoSourceServerIsSelected()
        {
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile = new SsrsMonitoringConsoleProfile();
            var mover = new ReportMoverViewModel
            {
                RightWebserver = new Webserver { Alias = "Target", WebserverUri = new Uri("http://localhost:2/ReportServer/ReportService2010.asmx") },
                DestinationReportMetadata = new ReportMetadata { ReportName = "Sales", ReportPath = "/Sales" }
            };
            mover.SelectedItems.Add(new ReportMetadata { ReportName = "Orders", ReportPath = "/Orders" });

            Assert.False(mover.DeployReportsCommand.CanExecute(null));
        }
    }
}
