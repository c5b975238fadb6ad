using System.Windows;
using GarbeNix.Common.Providers.Ssrs;

namespace SsrsMonitoringConsole
{
    /// <summary>
    /// The SSRS monitoring console: its generated Main starts the application, which loads the saved
    /// profile and then opens the MainWindow.
    /// </summary>
    public partial class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            // The profile is read before the window is created: the mover's view model picks the last used
            // servers from it when it is created, and the window's LoadedCommand restores from it.
            SsrsMonitoringConsoleProfileManager.LoadSsrsMonitoringConsoleProfile();
            base.OnStartup(e);
        }
    }
}
