/*
 * This view model moves reports between two report servers shown side by side. It builds a list of
 * distinct servers from the saved profile and restores the left and right choices last used. It
 * loads each side's report items on a background worker and sends a deploy message carrying the
 * selected items, both server URIs and a destination path. Messages registered under InstanceId
 * drive loading, server list updates, refreshes and the deployment result. Refresh saves the
 * current choices back to the profile, but Save does nothing until OnLoaded has finished.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssrs.Helpers;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public class ReportMoverViewModel : AlsavioViewModelBase
    {
        #region Fields
        /// <summary>
        /// Holds the item whose ReportPath becomes the deploy destination; DeployReportsCanExecute
        /// stays false while its path is null or blank.
        /// </summary>
        private ReportMetadata _destinationReportMetadata;

        /// <summary>
        /// Set when a load starts for the left pane and cleared on the UI thread when that load
        /// completes; a failed load clears both busy flags.
        /// </summary>
        private bool _isLeftBusy;

        private bool _isRightBusy;

        /// <summary>
        /// Shows the warnings log when true. FinishProcessing sets it, and HideLog and the start of
        /// DeployReports clear it.
        /// </summary>
        private bool _isWarningsPresent;

        private Webserver _leftWebserver;

        private Webserver _rightWebserver;

        private string _warningHeader;

        private ObservableCollection<Webserver> _webservers;

        private ObservableCollection<ReportMetadata> _selectedItems;

        /// <summary>
        /// Stays false until OnLoaded has run, so that Save cannot write to the profile during
        /// construction or during the refresh that OnLoaded itself starts.
        /// </summary>
        private bool _isLoaded;
        #endregion

        public ReportMoverViewModel()
        {
            _selectedItems = new ObservableCollection<ReportMetadata>();
            LeftWebReportItems = new ObservableCollection<ReportMetadata>();
            RightWebReportItems = new ObservableCollection<ReportMetadata>();
            Warnings = new ObservableCollection<ReportItemWarning>();
            // Only web services with a non-null URI are kept, passed through
            // WebserversHelper.GetDistinctWebservers; a profile with no list gives an empty
            // collection.
            _webservers = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices != null
                ? new ObservableCollection<Webserver>(WebserversHelper.GetDistinctWebservers(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices.Where(x => x.WebserverUri != null)))
                : new ObservableCollection<Webserver>();
            DeployReportsCommand = new RelayCommand(DeployReports, DeployReportsCanExecute);
            ConfigureServersCommand = new RelayCommand(ConfigureServers);
            HideLogCommand = new RelayCommand(HideLog);
            RefreshCommand = new RelayCommand(() => Refresh(new RefreshMessage()));
            // The previous choice is restored by comparing URI strings with OrdinalIgnoreCase, so
            // a stored value that differs only in case still matches. If nothing matches, the
            // result is null. The backing fields are assigned directly here, so no change
            // notification is raised.
            _leftWebserver = Webservers.FirstOrDefault(item => string.Compare(item.WebserverUri.ToString(), SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedLeftWebService,
                                                   StringComparison.OrdinalIgnoreCase) == 0);
            _rightWebserver = Webservers.FirstOrDefault(item => string.Compare(item.WebserverUri.ToString(), SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService,
                                                    StringComparison.OrdinalIgnoreCase) == 0);

            // Register messages
            Messenger.Default.Register<LoadedMessage>(this, InstanceId, OnLoaded);

            Messenger.Default.Register<WebserverActionMessage>(this, InstanceId, OnWebServersUpdated);
            Messenger.Default.Register<RefreshMessage>(this, InstanceId, Refresh);
            Messenger.Default.Register<FinishedProcessingMessage>(this, InstanceId, FinishProcessing);
        }

        #region Properties
        public ICommand DeployReportsCommand { get; private set; }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> Webservers
        {
            get { return _webservers; }
            // Change is checked by reference. Replacing the collection notifies bindings, while
            // OnWebServersUpdated clears and refills the existing instance instead.
            set
            {
                if (_webservers == value)
                {
                    return;
                }
                _webservers = value;
                RaisePropertyChanged("Webservers");
            }
        }

        public ICommand ConfigureServersCommand { get; private set; }

        public ReportMetadata DestinationReportMetadata
        {
            get { return _destinationReportMetadata; }
            set
            {
                if (_destinationReportMetadata == value)
                {
                    return;
                }
                _destinationReportMetadata = value;
                RaisePropertyChanged("DestinationReportMetadata");
            }
        }

        public ICommand HideLogCommand { get; private set; }

        public bool IsLeftBusy
        {
            get { return _isLeftBusy; }
            set
            {
                if (_isLeftBusy == value)
                {
                    return;
                }
                _isLeftBusy = value;
                RaisePropertyChanged("IsLeftBusy");
            }
        }

        public bool IsRightBusy
        {
            get { return _isRightBusy; }
            set
            {
                if (_isRightBusy == value)
                {
                    return;
                }
                _isRightBusy = value;
                RaisePropertyChanged("IsRightBusy");
            }
        }

        public bool IsWarningsPresent
        {
            get { return _isWarningsPresent; }
            set
            {
                if (_isWarningsPresent == value)
                {
                    return;
                }
                _isWarningsPresent = value;
                RaisePropertyChanged("IsWarningsPresent");
            }
        }
        public ObservableCollection<ReportMetadata> LeftWebReportItems { get; private set; }

        public Webserver LeftWebserver
        {
            get { return _leftWebserver; }
            set
            {
                if (_leftWebserver == value)
                {
                    return;
                }
                _leftWebserver = value;
                RaisePropertyChanged("LeftWebserver");
            }
        }

        public ObservableCollection<ReportMetadata> RightWebReportItems { get; private set; }

        public Webserver RightWebserver
        {
            get { return _rightWebserver; }
            set
            {
                if (_rightWebserver == value)
                {
                    return;
                }
                _rightWebserver = value;
                RaisePropertyChanged("RightWebserver");
            }
        }

        public string WarningHeader
        {
            get { return _warningHeader; }
            set
            {
                if (_warningHeader == value)
                {
                    return;
                }
                _warningHeader = value;
                RaisePropertyChanged("WarningHeader");
            }
        }

        public ObservableCollection<ReportItemWarning> Warnings { get; private set; }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<ReportMetadata> SelectedItems
        {
            get { return _selectedItems; }
            set
            {
                if (_selectedItems == value)
                {
                    return;
                }
                _selectedItems = value;
                RaisePropertyChanged("SelectedItems");
            }
        }

        #endregion Properties

        private void FinishProcessing(FinishedProcessingMessage message)
        {
            // The previous log is replaced, not appended to.
            Warnings.Clear();
            foreach (var warning in message.Warnings)
            {
                Warnings.Add(warning);
            }
            // A deployment with no warnings still shows one Information entry, so the log shown by
            // IsWarningsPresent is never empty.
            if (Warnings.Count == 0)
            {
                Warnings.Add(new ReportItemWarning { Message = Strings.ReportMoverViewModel_FinishProcessing_Reports_deployed_successfully_, Severity = "Information" });
            }
            IsWarningsPresent = true;

            // Only the right pane is reloaded after deploying. If RightWebserver or its URI is
            // null, Refresh returns and nothing reloads.
            Refresh(new RefreshMessage { IsLeftRefreshRequested = false, IsRightRefreshRequested = true, IsDatabaseRefreshRequested = false });
        }

        private void ConfigureServers()
        {
            Messenger.Default.Send(new ConfigureServersMessage(Webservers), InstanceId);
        }

        private void HideLog()
        {
            IsWarningsPresent = false;
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The background worker is reused.")]
        private void Refresh(RefreshMessage refreshMessage)
        {
            // Any side that is requested must have a server with a URI. Otherwise the whole
            // refresh is dropped, including the valid side and the Save. For example, left
            // requested with a null LeftWebserver and right requested with a valid server means
            // neither pane loads.
            if (!refreshMessage.IsLeftRefreshRequested && !refreshMessage.IsRightRefreshRequested)
            {
                return;
            }

            if (refreshMessage.IsLeftRefreshRequested && LeftWebserver?.WebserverUri == null)
            {
                return;
            }

            if (refreshMessage.IsRightRefreshRequested && RightWebserver?.WebserverUri == null)
            {
                return;
            }

            if (refreshMessage.IsLeftRefreshRequested)
            {
                IsLeftBusy = true;
                RefreshSsrsWebserver(LeftWebserver, true);
            }

            if (refreshMessage.IsRightRefreshRequested)
            {
                IsRightBusy = true;
                RefreshSsrsWebserver(RightWebserver, false);
            }

            if (refreshMessage.IsLeftRefreshRequested || refreshMessage.IsRightRefreshRequested)
            {
                // This runs as soon as the workers have started, so the profile records the chosen
                // URIs whether or not the loads later succeed.
                Save();
            }
        }

        /// <summary>
        /// Each call uses a new worker. IsLeft travels with the worker, so the completion handler
        /// knows which pane and busy flag to update.
        /// </summary>
        private void RefreshSsrsWebserver(Webserver webserver, bool isLeft)
        {
            // Load the report data from the webserver.
            var reportItemsBackgroundWorker = new ReportItemsBackgroundWorker
            {
                WebserverUri = webserver.WebserverUri,
                IsLeft = isLeft
            };
            reportItemsBackgroundWorker.DoWork += RetrieveReportItems;
            reportItemsBackgroundWorker.RunWorkerCompleted += FinishRetrieveReports;
            reportItemsBackgroundWorker.RunWorkerAsync();
        }

        private void FinishRetrieveReports(object sender, RunWorkerCompletedEventArgs args)
        {
            var worker = sender as ReportItemsBackgroundWorker;
            // An exception thrown in RetrieveReportItems arrives here as args.Error. The side that
            // failed is not read, so both busy flags are reset and one error message is sent on
            // the InstanceId channel.
            if (args.Error != null || worker == null)
            {
                try
                {
                    IsLeftBusy = false;
                    IsRightBusy = false;
                    Messenger.Default.Send(new ErrorEncounteredMessage
                    {
                        Exception = args.Error,
                        Message = args.Error?.Message ?? string.Empty,
                        Severity = "Severe",
                        StackTrace = args.Error != null ? args.Error.StackTrace : string.Empty,
                        Title = "Error connecting to Reporting Server"
                    }, InstanceId);
                }
                finally
                {
                    // The worker is disposed even if sending the error message throws.
                    if (worker != null)
                    {
                        worker.Dispose();
                    }
                }
                return;
            }

            worker.DoWork -= RetrieveReportItems;
            worker.RunWorkerCompleted -= FinishRetrieveReports;

            List<ReportMetadata> reportItems;
            bool isLeft;
            try
            {
                // Results are copied out before the worker is disposed. A null ReportMetadata
                // becomes an empty list, so the pane is cleared rather than left with old items.
                reportItems = (worker.ReportMetadata ?? Enumerable.Empty<ReportMetadata>()).ToList();
                isLeft = worker.IsLeft;
            }
            finally
            {
                worker.Dispose();
            }

            // The bound collections and flags are changed through the dispatcher.
            // CheckBeginInvokeOnUI runs the action at once when already on the UI thread and
            // queues it otherwise.
            DispatcherHelper.CheckBeginInvokeOnUI(() =>
            {
                var items = isLeft ? LeftWebReportItems : RightWebReportItems;
                // The pane is cleared and refilled item by item, so the existing collection
                // instance bound to the view is kept.
                items.Clear();
                foreach (var item in reportItems)
                {
                    items.Add(item);
                }

                if (isLeft)
                {
                    IsLeftBusy = false;
                }
                else
                {
                    IsRightBusy = false;
                }
            });
        }

        /// <summary>
        /// This applies a new server list from the messenger while keeping the current left and
        /// right choices where they still exist.
        /// </summary>
        private void OnWebServersUpdated(WebserverActionMessage message)
        {
            if (message == null)
            {
                return;
            }

            if (Webservers == null)
            {
                Webservers = new ObservableCollection<Webserver>();
            }

            // The current choices are captured before Clear so they can be matched against the new
            // entries afterwards.
            Webserver leftWebserver = LeftWebserver;
            Webserver rightWebserver = RightWebserver;
            Webservers.Clear();

            // With a null list, the collection stays empty and the old choices are left as they
            // were, without being matched again.
            if (message.Webservers == null)
            {
                return;
            }

            message.Webservers.Each(Webservers.Add);

            // get selections back if we can out of our updated webservers collection
           var webserverComparer = new WebserverEqualityComparer();
            // Each choice is replaced by the equal instance in the new list, using
            // WebserverEqualityComparer, so the choice refers to an object the collection holds. A
            // server no longer listed gives null.
            if (leftWebserver != null)
            {
                LeftWebserver = Webservers.FirstOrDefault(x => webserverComparer.Equals(x, leftWebserver));
            }

            if (rightWebserver != null)
            {
                RightWebserver = Webservers.FirstOrDefault(x => webserverComparer.Equals(x, rightWebserver));
            }
        }


        /// <summary>
        /// This runs on the worker thread and touches no view model state. The result is stored on
        /// the worker itself for FinishRetrieveReports to read, and args.Result only marks
        /// completion. The flag passed to LoadReportsFromServer is true for the right pane and
        /// false for the left.
        /// </summary>
        private static void RetrieveReportItems(object sender, DoWorkEventArgs args)
        {
            var backGroundWorker = sender as ReportItemsBackgroundWorker;
            if (backGroundWorker == null)
            {
                return;
            }

            var webserver = new WebserverReportServer2010(backGroundWorker.WebserverUri);
            backGroundWorker.ReportMetadata = webserver.LoadReportsFromServer(!backGroundWorker.IsLeft);
            args.Result = true;
        }

        /// <summary>
        /// The server list is rebuilt from the profile with the same filter as the constructor. A
        /// side is reselected only when its saved URI is not blank, and each side that ends up with
        /// a server is loaded.
        /// </summary>
        private void OnLoaded(LoadedMessage message)
        {
            var profile = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile;
            if (profile == null)
            {
                // A missing profile still marks the view as loaded, so later saves go ahead.
                _isLoaded = true;
                return;
            }

            Webservers = profile.ReportWebServices != null
                  ? new ObservableCollection<Webserver>(WebserversHelper.GetDistinctWebservers(profile.ReportWebServices.Where(x => x.WebserverUri != null)))
                  : new ObservableCollection<Webserver>();

            if (!string.IsNullOrWhiteSpace(profile.LastUsedLeftWebService))
            {
                LeftWebserver = Webservers.FirstOrDefault(x =>
                      string.Compare(x.WebserverUri.ToString(), profile.LastUsedLeftWebService,
                          StringComparison.OrdinalIgnoreCase) == 0);
            }

            if (!string.IsNullOrWhiteSpace(profile.LastUsedRightWebService))
            {
                RightWebserver = Webservers.FirstOrDefault(x =>
                      string.Compare(x.WebserverUri.ToString(), profile.LastUsedRightWebService,
                          StringComparison.OrdinalIgnoreCase) == 0);
            }

            // Both flags follow the choices, so Refresh's guard cannot drop this call. Because
            // _isLoaded is still false here, the Save inside Refresh is skipped.
            if (LeftWebserver != null || RightWebserver != null)
            {
                Refresh(new RefreshMessage
                {
                    IsLeftRefreshRequested = LeftWebserver != null,
                    IsRightRefreshRequested = RightWebserver != null
                });
            }

            _isLoaded = true;
        }

        /// <summary>
        /// The saved server list is rebuilt from the profile's own entries, filtered and
        /// deduplicated, not from the Webservers collection. Only the last-used URIs come from the
        /// current choices.
        /// </summary>
        private void Save()
        {
            if (!_isLoaded)
            {
                return;
            }
            // Save the webservers
            var webservers = new WebserverCollection();
            var distinctWebservers = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices != null
                  ? WebserversHelper.GetDistinctWebservers(SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices.Where(x => x.WebserverUri != null))
                  : Enumerable.Empty<Webserver>();

            webservers.AddRange(distinctWebservers);

            // Save the url names from drop down.
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedLeftWebService = LeftWebserver?.WebserverUri?.ToString() ?? string.Empty;
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedRightWebService = RightWebserver?.WebserverUri?.ToString() ?? string.Empty;
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ReportWebServices = webservers;
            SsrsMonitoringConsoleProfileManager.Save();
        }


        private bool DeployReportsCanExecute()
        {
            if (SelectedItems.Count == 0 || LeftWebserver == null || RightWebserver == null)
            {
                return false;
            }

            // Deploying needs at least one selected item, both servers selected and a destination
            // with a non-blank report path.
            return !string.IsNullOrWhiteSpace(DestinationReportMetadata?.ReportPath);
        }

        /// <summary>
        /// This relies on DeployReportsCanExecute, having already checked both servers and the
        /// destination path, before dereferencing them.
        /// </summary>
        private void DeployReports()
        {
            IsWarningsPresent = false;
            // Null entries and folders are filtered out. The Where is lazy, so the filter runs
            // against SelectedItems whenever the receiver enumerates it, not at the moment the
            // message is sent.
            var deployReportsMessage = new DeployReportsMessage(SelectedItems.Where(item =>
            {
                return item != null && item.ReportServicesItemType != Enums.ReportServicesItemType.Folder;
            }), LeftWebserver.WebserverUri, RightWebserver.WebserverUri, DestinationReportMetadata.ReportPath);
            Messenger.Default.Send(deployReportsMessage, InstanceId);
        }
        public ICommand RefreshCommand { get; set; }
    }
}
