/*
 * Coordinates the main window. On its first Loaded command it replays the saved
 * SsrsMonitoringConsoleProfile as messenger broadcasts, and it saves the profile whenever the
 * selected tab changes. The replay reconnects to the last used report database, announces the
 * stored web servers, and then selects the last used left and right servers, in that order. These
 * messages are sent without a token, so any recipient registered for their type receives them.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Providers.Ssrs.Messages;
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public class MainWindowViewModel : ViewModelBase
    {
        private bool _isLoaded;
        private int _selectedTabIndex;

        public MainWindowViewModel()
        {
            LoadedCommand = new RelayCommand(Loaded);

            // Listens to its own change notifications, so a change made through the
            // SelectedTabIndex setter leads to a profile save.
            PropertyChanged += MainWindowViewModel_PropertyChanged;
        }

        public int SelectedTabIndex
        {
            get { return _selectedTabIndex; }
            set
            {
                if (_selectedTabIndex == value)
                {
                    return;
                }

                _selectedTabIndex = value;

                RaisePropertyChanged("SelectedTabIndex");
            }
        }

        public ICommand LoadedCommand { get; set; }

        private void MainWindowViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Ignores every other property. The name match is case-insensitive, and a null or
            // blank name is skipped.
            if (e == null
                || string.IsNullOrWhiteSpace(e.PropertyName)
                || string.Compare(e.PropertyName, "SelectedTabIndex", StringComparison.OrdinalIgnoreCase) != 0) return;

            // Called once for each distinct tab change, because the setter only raises when the
            // index differs.
            SsrsMonitoringConsoleProfileManager.Save();
        }

        private void Loaded()
        {
            // This guard makes the replay run once, even if the view raises Loaded again.
            if (_isLoaded) { return; }

            _isLoaded = true;

            if(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase != null)
            {
                Messenger.Default.Send<ConnectToServerMessage>(
                    SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase);
            }

            if(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices != null)
            {
                var message = new WebserverActionMessage();
                // The stored web services go out together in one message, ahead of the left and
                // right selections.
                message.Webservers.AddRange(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices);
                Messenger.Default.Send(message);
            }

            var webservers = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices;

            if (webservers != null)
            {
                // Matches the saved URI text case-insensitively against each server's
                // WebserverUri. When nothing matches, the message is still sent, with Webserver
                // set to null.
                if(!string.IsNullOrWhiteSpace(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedLeftWebService))
                {
                    //So left it is...
                    var lastUsedLeftReportWebService =
                        webservers.FirstOrDefault(
                            x =>
                                string.Compare(x.WebserverUri.ToString(),
                                    SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedLeftWebService,
                                    StringComparison.OrdinalIgnoreCase) == 0);

                    Messenger.Default.Send(new WebserverActionMessage
                    {
                        IsLeft = true,
                        Webserver = lastUsedLeftReportWebService
                    });
                }

                if(!string.IsNullOrWhiteSpace(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService))
                {
                    //Let's see if we can find that last used right web service
                    var lastUsedRightReportWebService =
                        webservers.FirstOrDefault(
                            x =>
                                string.Compare(x.WebserverUri.ToString(),
                                    SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService,
                                    StringComparison.OrdinalIgnoreCase) == 0);

                    // Unlike the left message, this one does not set IsLeft.
                    Messenger.Default.Send(new WebserverActionMessage
                    {
                        Webserver = lastUsedRightReportWebService
                    });
                }
            }
        }
    }
}
