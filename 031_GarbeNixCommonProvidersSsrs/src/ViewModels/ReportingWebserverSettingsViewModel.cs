/*
 * Lets the user edit the list of report web servers stored in the shared
 * SsrsMonitoringConsoleProfile, then test, save and connect to them. The constructor loads the
 * profile's distinct entries that have a URI. Add, remove and save change the Webservers
 * collection, and Save writes a deduplicated copy back to the profile and broadcasts it. A test
 * runs TestServer on a BackgroundWorker, which sets the status properties and returns the URI it
 * tried. The completion handler writes a successful URI back into SelectedWebserver and, for
 * save-and-connect, saves and sends the connect and closing messages, all scoped by InstanceId.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.UI.Sql.ViewModels;
using GarbeNix.Common.Providers.Ssrs.Helpers;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public class ReportingWebserverSettingsViewModel : AlsavioViewModelBase
    {
        #region Private Fields

        private string _exceptionMessage;
        /// <summary>
        /// True from the moment a test worker starts until its completion handler finishes,
        /// whatever the test outcome.
        /// </summary>
        private bool _isBusyTestingConnection;
        private bool _isStatusPresent;
        /// <summary>
        /// Outcome of the most recent connection test, read by the completion handler to decide
        /// whether to keep the tested URI and whether save-and-connect goes ahead.
        /// </summary>
        private bool _isSuccessful;
        /// <summary>
        /// Gates the remove, test and save-and-connect commands; removal itself acts on
        /// SelectedWebservers, not on this item.
        /// </summary>
        private Webserver _selectedWebserver;
        /// <summary>
        /// Multi-selection list; it starts empty, so removal does nothing until the view fills it.
        /// </summary>
        private ObservableCollection<Webserver> _selectedWebservers;
        private string _statusMessage;
        private string _testMessage;
        private ObservableCollection<Webserver> _webservers;

        #endregion Private Fields

        #region Public Constructors

        public ReportingWebserverSettingsViewModel()
        {
            // When the profile has no ReportWebServices the list starts empty; otherwise entries
            // with a null WebserverUri are dropped before WebserversHelper removes duplicates.
            _webservers = (SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices != null) 
                ? new ObservableCollection<Webserver>(
                    WebserversHelper.GetDistinctWebservers(
                        SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices
                            .Where(x => x.WebserverUri != null)))
                : new ObservableCollection<Webserver>();
            _selectedWebservers = new ObservableCollection<Webserver>();

            // Add and Save are always enabled, while remove, test and save-and-connect need a
            // selected web server.
            AddWebServiceCommand = new RelayCommand(AddWebService);
            RemoveWebServiceCommand = new RelayCommand(RemoveSelectedWebServices, WebServiceCommandCanExecute);
            // The lambda reads Webservers when the command runs, so a collection assigned later
            // through the property is the one saved.
            SaveCommand = new RelayCommand(() => Save(Webservers));
            SaveAndConnectCommand = new RelayCommand(SaveAndConnect, WebServiceCommandCanExecute);
            TestServerCommand = new RelayCommand(TestServer, WebServiceCommandCanExecute);
        }

        #endregion Public Constructors

        #region Public Properties

        public ICommand AddWebServiceCommand { get; private set; }

        public ICommand RemoveWebServiceCommand { get; private set; }

        public ICommand SaveCommand { get; private set; }

        public ICommand SaveAndConnectCommand { get; private set; }

        public ICommand TestServerCommand { get; private set; }

        public string ExceptionMessage
        {
            get
            {
                return _exceptionMessage;
            }
            set
            {
                // Skipping equal values keeps bindings from receiving change notifications for no
                // change; the other properties follow the same pattern.
                if (_exceptionMessage == value)
                    return;

                _exceptionMessage = value;
                RaisePropertyChanged("ExceptionMessage");
            }
        }

        public bool IsBusyTestingConnection
        {
            get
            {
                return _isBusyTestingConnection;
            }
            set
            {
                if (_isBusyTestingConnection == value)
                    return;

                _isBusyTestingConnection = value;
                RaisePropertyChanged("IsBusyTestingConnection");
            }
        }

        public bool IsStatusPresent
        {
            get
            {
                return _isStatusPresent;
            }
            set
            {
                if (_isStatusPresent == value)
                    return;

                _isStatusPresent = value;
                RaisePropertyChanged("IsStatusPresent");
            }
        }

        public bool IsSuccessful
        {
            get
            {
                return _isSuccessful;
            }
            set
            {
                if (_isSuccessful == value)
                    return;

                _isSuccessful = value;
                RaisePropertyChanged("IsSuccessful");
            }
        }

        public Webserver SelectedWebserver
        {
            get
            {
                return _selectedWebserver;
            }
            set
            {
                if (_selectedWebserver == value)
                    return;

                _selectedWebserver = value;
                RaisePropertyChanged("SelectedWebserver");
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> SelectedWebservers
        {
            get
            {
                return _selectedWebservers;
            }
            set
            {
                if (_selectedWebservers == value)
                    return;

                _selectedWebservers = value;
                RaisePropertyChanged("SelectedWebservers");
            }
        }

        public string StatusMessage
        {
            get
            {
                return _statusMessage;
            }
            set
            {
                if (_statusMessage == value)
                    return;

                _statusMessage = value;
                RaisePropertyChanged("StatusMessage");
            }
        }

        public string TestMessage
        {
            get
            {
                return _testMessage;
            }
            set
            {
                if (_testMessage == value)
                    return;

                _testMessage = value;
                RaisePropertyChanged("TestMessage");
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> Webservers
        {
            get
            {
                return _webservers;
            }
            set
            {
                if (_webservers == value)
                    return;

                _webservers = value;
                RaisePropertyChanged("Webservers");
            }
        }

        #endregion Public Properties

        #region Private Methods

        /// <summary>
        /// RelayCommand calls this to decide whether the three guarded commands are enabled.
        /// </summary>
        private bool WebServiceCommandCanExecute()
        {
            return SelectedWebserver != null;
        }

        /// <summary>
        /// A new blank entry is added and selected; if its WebserverUri is still null at save time,
        /// Save leaves it out of the profile.
        /// </summary>
        private void AddWebService()
        {
            var webservice = new Webserver();
            Webservers.Add(webservice);
            SelectedWebserver = webservice;
            // Sent with InstanceId as the token, so only listeners registered with the same token
            // move focus to the new item.
            Messenger.Default.Send(new SetFocusToSelectedItemMessage(webservice), InstanceId);
        }

        private void RemoveSelectedWebServices()
        {
            if (SelectedWebservers == null)
                return;
            // ToList copies the selection first, so the loop is not broken if the selection
            // collection changes while items leave Webservers.
            foreach (var webservice in SelectedWebservers.ToList())
                Webservers.Remove(webservice);
            // Removal is persisted at once rather than waiting for the save command.
            Save(Webservers);
        }

        /// <summary>
        /// A null argument saves an empty list. Entries with a null URI are filtered out and
        /// duplicates collapsed only in the saved copy; the on-screen Webservers collection keeps
        /// them.
        /// </summary>
        private void Save(System.Collections.Generic.IEnumerable<Webserver> webservers)
        {
            var collection = new WebserverCollection();
            if (webservers != null)
                collection.AddRange(webservers);
            var distinctWebservers = new WebserverCollection();
            distinctWebservers.AddRange(
                WebserversHelper.GetDistinctWebservers(collection.Where(x => x.WebserverUri != null)));

            // The profile is replaced and saved before the message is sent, so subscribers reading
            // the profile see the new list.
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices = distinctWebservers;
            SsrsMonitoringConsoleProfileManager.Save();
            var webserverActionMessage = new WebserverActionMessage();
            webserverActionMessage.Webservers.AddRange(distinctWebservers);

            // Notify subscribers that the web servers have been updated
            Messenger.Default.Send(webserverActionMessage, InstanceId);
        }

        private void SaveAndConnect()
        {
            TestServerAsync(true);
        }

        private void TestServer()
        {
            TestServerAsync(false);
        }

        /// <summary>
        /// Clears any earlier status first. A missing or relative URI, such as
        /// "server/ReportServer", shows the format message and returns without starting a worker,
        /// so the busy flag stays false.
        /// </summary>
        private void TestServerAsync(bool isSaveAndConnect)
        {
            StatusMessage = null;
            IsStatusPresent = false;

            if ((SelectedWebserver == null) || (SelectedWebserver.WebserverUri == null) ||
                (!SelectedWebserver.WebserverUri.IsAbsoluteUri))
            {
                StatusMessage = "Report Server URL is not in a valid format.";
                IsStatusPresent = true;
                return;
            }

            TestMessage = string.Format(CultureInfo.CurrentCulture, "Testing {0} Connection",
                SelectedWebserver.Alias);
            IsBusyTestingConnection = true;

            // The worker runs TestServer off the calling thread; the completion handler runs on
            // the starting thread's synchronization context.
            using (var worker = new BackgroundWorker())
            {
                worker.DoWork += (sender, args) => TestServer(args);
                worker.RunWorkerCompleted += (sender, args) =>
                {
                    // Writing back the returned URI keeps a successful fallback address, such as
                    // one with ReportService2010.asmx appended, on the selected entry.
                    if (SelectedWebserver != null && IsSuccessful)
                        SelectedWebserver.WebserverUri = args.Result as Uri;

                    // It's okay to process SaveAndConnect behavior, if:
                    // - User is trying to add a new report server (SelectedWebserver == null).
                    // 
                    // OR
                    //
                    // - User is trying to connect to an existing report server, but the
                    //   connection test is successful (SelectedWebserver != null && IsSuccessful).
                    if (isSaveAndConnect)
                    {
                        if (SelectedWebserver == null || (SelectedWebserver != null && IsSuccessful))
                        {
                            // Saving happens before the connect message, so the server being
                            // connected is already in the profile; the closing message is sent
                            // last.
                            Save(Webservers);
                            Messenger.Default.Send(
                                new ConnectToWebServiceMessage 
                                    { ControlState = ControlState.Opened, Webserver = SelectedWebserver },
                                InstanceId);
                            Messenger.Default.Send(
                                new OperationCompleteMessage { ControlState = ControlState.Closing },
                                InstanceId);
                        }
                    }
                    // Reset whatever the outcome, including when save-and-connect does not
                    // proceed.
                    IsBusyTestingConnection = false;
                };
                worker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Runs on the worker thread and sets view-model properties directly from there; its result
        /// is the URI actually tested.
        /// </summary>
        private void TestServer(DoWorkEventArgs args)
        {
            // Store the Uri before testing the connection. This will
            // allow us to decide what to do in the UI thread depending
            // on the success of the connection.
            var webserverUri = SelectedWebserver.WebserverUri;
            var server = new WebserverReportServer2010(webserverUri);
            var eventArgs = server.TestWebserverConnection();

            // If the connection fails and the address doesn't end in .asmx,
            // append ReportService2010.asmx to the address and test the connection again:
            // http://server/ReportService.asmx fails but http://server/ReportService2010.asmx is successful,
            // so update the property accordingly.
            if (eventArgs.IsErrorPresent && !string.IsNullOrWhiteSpace(eventArgs.ExceptionMessage))
            {
                string url = SelectedWebserver.WebserverUri.ToString();

                if (!url.ToUpperInvariant().EndsWith(".ASMX", StringComparison.OrdinalIgnoreCase))
                {
                    // Trimming trailing slashes avoids a double slash before the appended file
                    // name.
                    url = url.TrimEnd(new char[] {'/'});
                    url = url + "/ReportService2010.asmx";
                    // webserverUri now names the retry address even if the retry also fails; the
                    // completion handler only applies it when IsSuccessful is true.
                    webserverUri = new Uri(url);
                    var asmxServer = new WebserverReportServer2010(webserverUri);
                    eventArgs = asmxServer.TestWebserverConnection();
                }
            }

            // If no result object came back, IsSuccessful keeps its value from the previous test.
            if (eventArgs != null)
            {
                StatusMessage = eventArgs.IsErrorPresent ? eventArgs.ErrorMessage : null;
                ExceptionMessage = eventArgs.IsErrorPresent ? eventArgs.ExceptionMessage : null;
                IsSuccessful = (!eventArgs.IsErrorPresent) && (string.IsNullOrWhiteSpace(eventArgs.ErrorMessage));
            }

            // The final status text depends only on IsSuccessful; for a failure, detail remains
            // available in ExceptionMessage.
            StatusMessage = IsSuccessful ? "Test successful" : "Couldn't connect to server.";
            IsStatusPresent = !string.IsNullOrWhiteSpace(StatusMessage);

            // The completion handler reads this through args.Result and casts it back to Uri.
            args.Result = webserverUri;
        }

        #endregion Private Methods
    }
}
