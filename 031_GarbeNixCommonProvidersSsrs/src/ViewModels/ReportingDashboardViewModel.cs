/*
 * Drives a monitoring dashboard with three lists read from a report server database: most active
 * users, most frequently run reports and slowest reports. A connection arrives either as a
 * ConnectToServerMessage through the MVVM Light messenger or from the last used database stored in
 * the profile. LoadDashboard restores the saved row counts, clears the three loaded flags and
 * starts the three list methods. Each list method clears its collection, checks the shared
 * connection, runs its query on a BackgroundWorker and fills the collection when the worker
 * completes, sending an ErrorEncounteredMessage on failure. Changing a row count reloads that one
 * list and writes all three counts back to the profile.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Providers.Ssrs.Interfaces;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.UI.Sql.ViewModels;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Windows.Input;
using Telerik.Windows.Controls;
using ErrorEventArgs = System.IO.ErrorEventArgs;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// Holds the current connection in _connectToServerMessage, which all three list methods read.
    /// One loaded flag per list stops a second query until LoadDashboard or a row count change
    /// clears it.
    /// </summary>
    public class ReportingDashboardViewModel : AlsavioViewModelBase
    {
        #region [ Constants ]

        /// <summary>
        /// Row limit passed to the server when a list has no selected option. A saved count of 0
        /// maps to a null option, and so does a count above the largest option.
        /// </summary>
        private const int MaxAllowedItems = 1000000;

        /// <summary>
        /// Shared by the SlowestReportsTileState setter and the matching case in OnPropertyChanged,
        /// so both use the same name.
        /// </summary>
        private const string SlowestReportsTileStatePropertyName = "SlowestReportsTileState";

        #endregion

        #region [ Fields ]

        private NumberOfItemsOption _activeUsersTopSelectedValue;
        /// <summary>
        /// The connection the list methods query. It is null or incomplete until LoadAllReports or
        /// LoadDashboard sets it.
        /// </summary>
        private ConnectToServerMessage _connectToServerMessage;
        private NumberOfItemsOption _frequentReportsTopSelectedValue;
        private bool _isMostActiveUsersBusy;
        private bool _isMostActiveUsersLoaded;
        private bool _isMostFrequenReportsBusy;
        private bool _isMostFrequentReportsLoaded;
        private bool _isSlowestReportsBusy;
        private bool _isSlowestReportsLoaded;
        private string _longestRunningReportsHeader;
        private NumberOfItemsOption _longestRunningReportsTopSelectedValue;
        private TileViewItemState _slowestReportsTileState;

        #endregion

        #region [ Event Handlers ]

        /// <summary>
        /// Starts with an empty handler, so the invocation list is not empty even before anyone
        /// subscribes.
        /// </summary>
        public event EventHandler<ErrorEventArgs> ErrorEncountered = (e, f) => { };

        public event EventHandler<Common.Events.StatusMessageEventArgs> StatusUpdated = (e, f) => { };

        #endregion

        #region [ Constructors ]

        /// <summary>
        /// Sets up the row count choices, empty lists, commands and messenger subscriptions. No
        /// list is loaded here; loading waits for a ConnectToServerMessage, a database refresh or
        /// one of the load commands.
        /// </summary>
        public ReportingDashboardViewModel()
        {
            NumberOfItemsOptions = new ObservableCollection<NumberOfItemsOption>
            {
                new NumberOfItemsOption(5),
                new NumberOfItemsOption(10),
                new NumberOfItemsOption(15),
                new NumberOfItemsOption(20),
                new NumberOfItemsOption(25),
                new NumberOfItemsOption(50),
                new NumberOfItemsOption(75),
                new NumberOfItemsOption(100),
                new NumberOfItemsOption(200),
                new NumberOfItemsOption(500),
                new NumberOfItemsOption(1000),
                new NumberOfItemsOption(2000),
                new NumberOfItemsOption(5000),
                new NumberOfItemsOption(10000)
            };
            // Starts with the header for a tile that is not minimized, matching the default tile
            // state until OnPropertyChanged switches it.
            _longestRunningReportsHeader = Properties.Strings.LongestRunningReportsOnAverage;
            // Index 4 is the option 25, so each list starts at 25 rows. The fields are set
            // directly, so no PropertyChanged fires and nothing loads yet.
            _activeUsersTopSelectedValue = _frequentReportsTopSelectedValue = _longestRunningReportsTopSelectedValue = NumberOfItemsOptions[4];
            MostActiveUsers = new ObservableCollection<ReportUser>();
            MostFrequentReports = new ObservableCollection<ReportMetadata>();
            SlowestReports = new ObservableCollection<ReportMetadata>();
            ListSlowestReportsCommand = new RelayCommand(ListSlowestReports);
            ListMostActiveUsersCommand = new RelayCommand(ListMostActiveUsers);
            ListMostFrequentReportsCommand = new RelayCommand(ListMostFrequentReports);
            LoadAllReportsCommand = new RelayCommand(LoadAllReports);
            // Refresh and load-all share one method, so a refresh also rereads the profile and the
            // last used database.
            RefreshCommand = new RelayCommand(LoadAllReports);
            Messenger.Default.Register<RefreshMessage>(this, message =>
            {
                // Only a database-only refresh reloads here. A message that also asks for a web
                // refresh is ignored by this view model.
                if (message != null && message.IsDatabaseRefreshRequested && !message.IsWebRefreshRequested)
                {
                    LoadAllReports();
                }
            });
            // A connection chosen elsewhere is passed straight to LoadDashboard, which reloads all
            // three lists against it.
            Messenger.Default.Register<ConnectToServerMessage>(this, LoadDashboard);
            // In the designer, sample rows fill the slowest reports list, since no server is
            // reached there.
            if (IsInDesignMode)
            {
                LoadMockDesignerData();
            }
            // Subscribed last, so the assignments above cannot trigger reloads or profile saves.
            PropertyChanged += OnPropertyChanged;
        }

        #endregion

        #region [ Properties ]

        /// <summary>
        /// Bound to a busy indicator. It is set before a worker starts and cleared when the worker
        /// completes.
        /// </summary>
        public bool IsMostActiveUsersBusy
        {
            get { return _isMostActiveUsersBusy; }
            set
            {
                if (_isMostActiveUsersBusy == value)
                {
                    return;
                }
                _isMostActiveUsersBusy = value;
                RaisePropertyChanged("IsMostActiveUsersBusy");
            }
        }

        public bool IsMostFrequentReportsBusy
        {
            get { return _isMostFrequenReportsBusy; }
            set
            {
                if (_isMostFrequenReportsBusy == value)
                {
                    return;
                }
                _isMostFrequenReportsBusy = value;
                RaisePropertyChanged("IsMostFrequentReportsBusy");
            }
        }

        public bool IsSlowestReportsBusy
        {
            get { return _isSlowestReportsBusy; }
            set
            {
                if (_isSlowestReportsBusy == value)
                {
                    return;
                }
                _isSlowestReportsBusy = value;
                RaisePropertyChanged("IsSlowestReportsBusy");
            }
        }

        public ObservableCollection<ReportUser> MostActiveUsers { get; }

        public ObservableCollection<ReportMetadata> MostFrequentReports { get; }

        public ObservableCollection<ReportMetadata> SlowestReports { get; }

        public ICommand ListMostActiveUsersCommand { get; set; }

        public ICommand ListMostFrequentReportsCommand { get; set; }

        public ICommand ListSlowestReportsCommand { get; set; }

        public ICommand LoadAllReportsCommand { get; set; }

        public ICommand RefreshCommand { get; private set; }

        public ObservableCollection<NumberOfItemsOption> NumberOfItemsOptions { get; }

        /// <summary>
        /// Row count for the slowest reports list. A real change raises PropertyChanged, and
        /// OnPropertyChanged then reloads that list and saves the profile.
        /// </summary>
        public NumberOfItemsOption LongestRunningReportsTopSelectedValue
        {
            get { return _longestRunningReportsTopSelectedValue; }
            set
            {
                // Counts as no change when both are null or when Equals reports a match, so
                // reselecting the same option neither reloads nor saves.
                if (_longestRunningReportsTopSelectedValue == null && value == null || _longestRunningReportsTopSelectedValue != null && _longestRunningReportsTopSelectedValue.Equals(value))
                {
                    return;
                }
                _longestRunningReportsTopSelectedValue = value;
                RaisePropertyChanged("LongestRunningReportsTopSelectedValue");
            }
        }

        public NumberOfItemsOption FrequentReportsTopSelectedValue
        {
            get { return _frequentReportsTopSelectedValue; }
            set
            {
                if (_frequentReportsTopSelectedValue == null && value == null || _frequentReportsTopSelectedValue != null && _frequentReportsTopSelectedValue.Equals(value))
                {
                    return;
                }
                _frequentReportsTopSelectedValue = value;
                RaisePropertyChanged("FrequentReportsTopSelectedValue");
            }
        }

        public NumberOfItemsOption ActiveUsersTopSelectedValue
        {
            get { return _activeUsersTopSelectedValue; }
            set
            {
                if (_activeUsersTopSelectedValue == null && value == null || _activeUsersTopSelectedValue != null && _activeUsersTopSelectedValue.Equals(value))
                {
                    return;
                }
                _activeUsersTopSelectedValue = value;
                RaisePropertyChanged("ActiveUsersTopSelectedValue");
            }
        }

        /// <summary>
        /// Raising this property lets OnPropertyChanged swap LongestRunningReportsHeader between
        /// its short and long forms.
        /// </summary>
        public TileViewItemState SlowestReportsTileState
        {
            get { return _slowestReportsTileState; }
            set
            {
                if (_slowestReportsTileState == value)
                {
                    return;
                }
                _slowestReportsTileState = value;
                RaisePropertyChanged(SlowestReportsTileStatePropertyName);
            }
        }

        public string LongestRunningReportsHeader
        {
            get { return _longestRunningReportsHeader; }
            set
            {
                if (_longestRunningReportsHeader == value)
                {
                    return;
                }
                _longestRunningReportsHeader = value;
                RaisePropertyChanged("LongestRunningReportsHeader");
            }
        }

        #endregion

        #region [ Event Methods ]

        /// <summary>
        /// Reacts only to this object's own property changes. Row count changes force a reload of
        /// their list, and a tile state change swaps the header.
        /// </summary>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            // A null property name, which can mean that every property changed, is skipped, so it
            // never triggers a reload.
            if (this != sender || propertyChangedEventArgs == null || propertyChangedEventArgs.PropertyName == null)
            {
                return;
            }
            bool saveSetting = false;
            switch (propertyChangedEventArgs.PropertyName)
            {
                // Changing a row count clears the matching loaded flag so the list is queried
                // again at the new size. The new count is then written to the profile.
                // LoadDashboard restores the saved counts without running this handler.
                case "ActiveUsersTopSelectedValue":
                    _isMostActiveUsersLoaded = false;
                    ListMostActiveUsers();
                    saveSetting = true;
                    break;
                case "FrequentReportsTopSelectedValue":
                    _isMostFrequentReportsLoaded = false;
                    ListMostFrequentReports();
                    saveSetting = true;
                    break;
                case "LongestRunningReportsTopSelectedValue":
                    _isSlowestReportsLoaded = false;
                    ListSlowestReports();
                    saveSetting = true;
                    break;
                case SlowestReportsTileStatePropertyName:
                    // A minimized tile gets the LongestRunningReportsOnAvg string and any other
                    // state gets LongestRunningReportsOnAverage.
                    LongestRunningReportsHeader = SlowestReportsTileState == TileViewItemState.Minimized ? Properties.Strings.LongestRunningReportsOnAvg : Properties.Strings.LongestRunningReportsOnAverage;
                    break;
            }
            // All three counts are saved together, even when only one of them changed.
            if (saveSetting)
            {
                SaveSettings();
            }
        }

        #endregion

        #region [ Private Methods ]

        /// <summary>
        /// Copies the three selected counts into the shared profile and writes it out.
        /// </summary>
        private void SaveSettings()
        {
            // A null option is stored as 0. FindNumberOfItemsOption maps 0 back to null, so a list
            // with no limit keeps having none after a reload.
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ActiveUsersTopSelectedValue = ActiveUsersTopSelectedValue?.Value ?? 0;
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.FrequentReportsTopSelectedValue = FrequentReportsTopSelectedValue?.Value ?? 0;
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LongestRunningReportsTopSelectedValue = LongestRunningReportsTopSelectedValue?.Value ?? 0;
            SsrsMonitoringConsoleProfileManager.Save();
        }

        #endregion

        #region [ Overriden Methods ]

        public override void Cleanup()
        {
            // Empties only the slowest reports list before the base cleanup runs. The other two
            // lists keep their items.
            SlowestReports.Clear();
            base.Cleanup();
        }

        #endregion

        #region [ CRUD Methods ]

        /// <summary>
        /// Loads the most active users for the current connection on a background thread and adds
        /// them to MostActiveUsers once the worker completes.
        /// </summary>
        private void ListMostActiveUsers()
        {
            // Cleared before either check, so the list is empty after any early return below.
            MostActiveUsers.Clear();
            // A connection needs a server and a database. With SQL authentication it also needs a
            // user name. If the message is null, the first test is already true, so the later
            // dereferences never run on null.
            if (string.IsNullOrWhiteSpace(_connectToServerMessage?.Server) || string.IsNullOrWhiteSpace(_connectToServerMessage?.Database) || !_connectToServerMessage.IsWindowsAuthentication && string.IsNullOrWhiteSpace(_connectToServerMessage.UserName))
            {
                return;
            }
            if (_isMostActiveUsersLoaded)
            {
                return;
            }
            // The flag is set before the worker starts, so another call in the meantime returns
            // early. It stays set after a failure, and only LoadDashboard or a row count change
            // clears it.
            IsMostActiveUsersBusy = _isMostActiveUsersLoaded = true;
            using (var bw = new BackgroundWorker())
            {
                bw.DoWork += (sender, args) =>
                {
                    // A new report server object is built from the shared connection on each run,
                    // on the worker thread.
                    ISqlServerReportServer reportServer = new SqlServerReportServer2010(_connectToServerMessage);
                    using (var tokenSource = new CancellationTokenSource())
                    {
                        // The row count is read when the worker runs. A null option asks for up to
                        // MaxAllowedItems rows.
                        args.Result = reportServer.ListMostActiveUsers(ActiveUsersTopSelectedValue?.Value ?? MaxAllowedItems,
                            tokenSource.Token);
                    }
                };
                // BackgroundWorker raises this on the thread that started it when that thread has
                // a synchronization context, so on the UI thread the collection is changed there.
                bw.RunWorkerCompleted += (sender, args) =>
                {
                    if (args.Error != null)
                    {
                        // The code 10001DB tells this failure apart from the other two lists,
                        // which use 10002DB and 10003DB.
                        var errorEncounteredMessage = new ErrorEncounteredMessage
                        {
                            Exception = args.Error,
                            Code = "10001DB",
                            Message = args.Error.Message,
                            Severity = "Error",
                            StackTrace = args.Error.StackTrace,
                            Title = "BI xPress Error"
                        };
                        // Sent with InstanceId as the token, so only recipients registered with
                        // this view model's token receive it.
                        Messenger.Default.Send(errorEncounteredMessage, InstanceId);
                        IsMostActiveUsersBusy = false;
                        return;
                    }
                    // Any result that is not a sequence of ReportUser, including null, leaves the
                    // list empty.
                    var result = args.Result as IEnumerable<ReportUser>;
                    if (result == null)
                    {
                        return;
                    }
                    foreach (var item in result)
                    {
                        MostActiveUsers.Add(item);
                    }
                    IsMostActiveUsersBusy = false;
                };
                bw.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Same flow as ListMostActiveUsers, for MostFrequentReports, with its own loaded flag,
        /// busy flag and error code 10002DB.
        /// </summary>
        private void ListMostFrequentReports()
        {
            MostFrequentReports.Clear();
            if (string.IsNullOrWhiteSpace(_connectToServerMessage?.Server) || string.IsNullOrWhiteSpace(_connectToServerMessage?.Database) || !_connectToServerMessage.IsWindowsAuthentication && string.IsNullOrWhiteSpace(_connectToServerMessage.UserName))
            {
                return;
            }
            if (_isMostFrequentReportsLoaded)
            {
                return;
            }
            // Marks the list loaded before the query, so a repeated call does not start a second
            // worker while this one runs.
            IsMostFrequentReportsBusy = _isMostFrequentReportsLoaded = true;
            using (var bw = new BackgroundWorker())
            {
                bw.DoWork += (sender, args) =>
                {
                    ISqlServerReportServer reportServer = new SqlServerReportServer2010(_connectToServerMessage);
                    using (var tokenSource = new CancellationTokenSource())
                    {
                        // A null option means no chosen limit, so up to MaxAllowedItems reports
                        // are requested.
                        args.Result = reportServer.ListMostFrequentReports(FrequentReportsTopSelectedValue?.Value ?? MaxAllowedItems, tokenSource.Token);
                    }
                };
                bw.RunWorkerCompleted += (sender, args) =>
                {
                    if (args.Error != null)
                    {
                        var errorEncounteredMessage = new ErrorEncounteredMessage
                        {
                            Exception = args.Error,
                            Code = "10002DB",
                            Message = args.Error.Message,
                            Severity = "Error",
                            StackTrace = args.Error.StackTrace,
                            Title = "BI xPress Error"
                        };
                        Messenger.Default.Send(errorEncounteredMessage, InstanceId);
                        IsMostFrequentReportsBusy = false;
                        return;
                    }
                    // A null or differently typed result returns before any rows are added.
                    var result = args.Result as IEnumerable<ReportMetadata>;
                    if (result == null)
                    {
                        return;
                    }
                    foreach (var item in result)
                    {
                        MostFrequentReports.Add(item);
                    }
                    IsMostFrequentReportsBusy = false;
                };
                bw.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Same flow as the other two list methods, for SlowestReports, with error code 10003DB.
        /// Its row count comes from LongestRunningReportsTopSelectedValue.
        /// </summary>
        private void ListSlowestReports()
        {
            SlowestReports.Clear();
            if (string.IsNullOrWhiteSpace(_connectToServerMessage?.Server) || string.IsNullOrWhiteSpace(_connectToServerMessage?.Database) || !_connectToServerMessage.IsWindowsAuthentication && string.IsNullOrWhiteSpace(_connectToServerMessage.UserName))
            {
                return;
            }
            if (_isSlowestReportsLoaded)
            {
                return;
            }
            // The busy flag and the loaded flag are set together. After a failure only the busy
            // flag is cleared.
            IsSlowestReportsBusy = _isSlowestReportsLoaded = true;
            using (var bw = new BackgroundWorker())
            {
                bw.DoWork += (sender, args) =>
                {
                    ISqlServerReportServer reportServer = new SqlServerReportServer2010(_connectToServerMessage);
                    using (var tokenSource = new CancellationTokenSource())
                    {
                        // The row count is read on the worker thread when the query starts, not
                        // when the method is called.
                        args.Result = reportServer.ListSlowestReports(LongestRunningReportsTopSelectedValue?.Value ?? MaxAllowedItems, tokenSource.Token);
                    }
                };
                bw.RunWorkerCompleted += (sender, args) =>
                {
                    if (args.Error != null)
                    {
                        var errorEncounteredMessage = new ErrorEncounteredMessage
                        {
                            Exception = args.Error,
                            Code = "10003DB",
                            Message = args.Error.Message,
                            Severity = "Error",
                            StackTrace = args.Error.StackTrace,
                            Title = "BI xPress Error"
                        };
                        Messenger.Default.Send(errorEncounteredMessage, InstanceId);
                        IsSlowestReportsBusy = false;
                        return;
                    }
                    // A null result leaves SlowestReports as it was after the Clear above.
                    var result = args.Result as IEnumerable<ReportMetadata>;
                    if (result == null)
                    {
                        return;
                    }
                    foreach (var item in result)
                    {
                        SlowestReports.Add(item);
                    }
                    IsSlowestReportsBusy = false;
                };
                bw.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Rereads the profile and reloads the dashboard against its last used report database. If
        /// that database lacks a server or database name, it asks for the connection explorer
        /// instead.
        /// </summary>
        private void LoadAllReports()
        {
            SsrsMonitoringConsoleProfileManager.LoadSsrsMonitoringConsoleProfile();
            // The profile value is used directly as the connection, so LoadDashboard gets a
            // non-null argument whenever the profile has one.
            _connectToServerMessage = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase;
            LoadDashboard(_connectToServerMessage);
            // The second test needs no null check, because a null message already makes the first
            // test true.
            if (string.IsNullOrWhiteSpace(_connectToServerMessage?.Server) || string.IsNullOrWhiteSpace(_connectToServerMessage.Database))
            {
                // The message is sent with InstanceId as the token, like the error messages, so it
                // reaches recipients of this view model's token only.
                Messenger.Default.Send(new DatabaseConnectionExplorerMessage(), InstanceId);
            }
        }

        /// <summary>
        /// Restores the saved row counts, fixes negative saved counts, picks the connection and, if
        /// the connection is complete, starts all three lists.
        /// </summary>
        private void LoadDashboard(ConnectToServerMessage connectToServerMessage)
        {
            // Read before any setter runs. The setters below can change the selected options, but
            // with the handler detached they do not save the profile.
            var savedActiveUsersTopSelectedValue = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ActiveUsersTopSelectedValue;
            var savedFrequentReportsTopSelectedValue = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.FrequentReportsTopSelectedValue;
            var savedLongestRunningReportsTopSelectedValue = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LongestRunningReportsTopSelectedValue;
            // Detached so that restoring the saved counts neither reloads lists nor overwrites the
            // profile. The handler is attached again right after.
            PropertyChanged -= OnPropertyChanged;
            ActiveUsersTopSelectedValue = FindNumberOfItemsOption(savedActiveUsersTopSelectedValue);
            FrequentReportsTopSelectedValue = FindNumberOfItemsOption(savedFrequentReportsTopSelectedValue);
            LongestRunningReportsTopSelectedValue = FindNumberOfItemsOption(savedLongestRunningReportsTopSelectedValue);
            PropertyChanged += OnPropertyChanged;
            bool savedSettings = false;
            // A negative saved count shows as 25 through FindNumberOfItemsOption. Here the profile
            // is also set to 25, so the stored value matches the shown one. For example, -1 gives
            // option 25 in the UI, 25 in the profile and one Save.
            if (savedActiveUsersTopSelectedValue < 0)
            {
                SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.ActiveUsersTopSelectedValue = 25;
                savedSettings = true;
            }
            if (savedFrequentReportsTopSelectedValue < 0)
            {
                SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.FrequentReportsTopSelectedValue = 25;
                savedSettings = true;
            }
            if (savedLongestRunningReportsTopSelectedValue < 0)
            {
                SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LongestRunningReportsTopSelectedValue = 25;
                savedSettings = true;
            }
            // The profile is written once, and only if at least one count was fixed.
            if (savedSettings)
            {
                SsrsMonitoringConsoleProfileManager.Save();
            }
            // The loaded flags are cleared after the row counts are restored. This way the three
            // lists below always query again for the new connection, even if an earlier load
            // already marked them as loaded.
            _isMostActiveUsersLoaded = false;
            _isMostFrequentReportsLoaded = false;
            _isSlowestReportsLoaded = false;

            // An explicit connection wins. Otherwise a new message is built from the profile's
            // last used database, or null is used when the profile has none.
            _connectToServerMessage = connectToServerMessage ?? (SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase == null ? (ConnectToServerMessage)null : new ConnectToServerMessage
            {
                ConnectTimeoutInSeconds = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.ConnectTimeoutInSeconds,
                Database = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.Database,
                Instance = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.Instance,
                IsWindowsAuthentication = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.IsWindowsAuthentication,
                Password = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.Password,
                Server = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.Server,
                UserName = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase.UserName
            });
            // Same completeness rule as the list methods, so an incomplete connection leaves all
            // three lists untouched here.
            if (string.IsNullOrWhiteSpace(_connectToServerMessage?.Server) || string.IsNullOrWhiteSpace(_connectToServerMessage?.Database) || !_connectToServerMessage.IsWindowsAuthentication && string.IsNullOrWhiteSpace(_connectToServerMessage.UserName))
            {
                return;
            }
            // Each call starts its own BackgroundWorker, so the three queries can run at the same
            // time.
            ListMostActiveUsers();
            ListMostFrequentReports();
            ListSlowestReports();
        }

        /// <summary>
        /// Maps a stored row count to one of the offered options. A positive count rounds up to the
        /// first option at or above it, 0 means no option, and a negative count means 25.
        /// </summary>
        private NumberOfItemsOption FindNumberOfItemsOption(int topValue)
        {
            NumberOfItemsOption numberOfItemsOption;
            if (topValue > 0)
            {
                // Both tests accept only options at or above topValue, and the options are in
                // ascending order, so 30 gives 50 and 10 gives 10. A count above 10000 finds
                // nothing and yields null, which the list methods turn into MaxAllowedItems.
                numberOfItemsOption = NumberOfItemsOptions.FirstOrDefault(x => x.Value >= topValue && !(topValue > x.Value));
            }
            else if (topValue == 0)
            {
                // Null here means no limit: the query then asks for MaxAllowedItems rows.
                numberOfItemsOption = null;
            }
            else
            {
                // First rather than FirstOrDefault, because option 25 is always in the list built
                // by the constructor.
                numberOfItemsOption = NumberOfItemsOptions.First(x => x.Value == 25);
            }
            return numberOfItemsOption;
        }

        #endregion

        #region [ Private Methods ]

        /// <summary>
        /// Fills SlowestReports with sample rows for design mode only.
        /// </summary>
        private void LoadMockDesignerData()
        {
            // Seven random ids. Some rows below reuse an id, so one report shows up several times
            // with different run times.
            var selectedObjects = new object[]
            {
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString(),
                Guid.NewGuid().ToString()
            };
            // Each row starts a fixed span before now and ends now. For example, Report 1 here
            // runs 8 hours, 49 minutes and 42 seconds.
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 1", StartDateTime = DateTime.Now.Subtract(new TimeSpan(8, 49, 42)), EndDateTime = DateTime.Now, ReportId = selectedObjects[0].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 2", StartDateTime = DateTime.Now.Subtract(new TimeSpan(7, 2, 25)), EndDateTime = DateTime.Now, ReportId = selectedObjects[1].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 3", StartDateTime = DateTime.Now.Subtract(new TimeSpan(5, 21, 12)), EndDateTime = DateTime.Now, ReportId = selectedObjects[2].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 4", StartDateTime = DateTime.Now.Subtract(new TimeSpan(7, 30, 49)), EndDateTime = DateTime.Now, ReportId = selectedObjects[3].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 5", StartDateTime = DateTime.Now.Subtract(new TimeSpan(6, 50, 17)), EndDateTime = DateTime.Now, ReportId = selectedObjects[4].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 6", StartDateTime = DateTime.Now.Subtract(new TimeSpan(7, 59, 19)), EndDateTime = DateTime.Now, ReportId = selectedObjects[5].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 7", StartDateTime = DateTime.Now.Subtract(new TimeSpan(8, 25, 57)), EndDateTime = DateTime.Now, ReportId = selectedObjects[6].ToString() });
            // Third and fourth rows for the id of Report 1, giving that report several runs of
            // different length.
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 1", StartDateTime = DateTime.Now.Subtract(new TimeSpan(9, 11, 34)), EndDateTime = DateTime.Now, ReportId = selectedObjects[0].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 1", StartDateTime = DateTime.Now.Subtract(new TimeSpan(2, 34, 25)), EndDateTime = DateTime.Now, ReportId = selectedObjects[0].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 2", StartDateTime = DateTime.Now.Subtract(new TimeSpan(3, 43, 20)), EndDateTime = DateTime.Now, ReportId = selectedObjects[1].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 3", StartDateTime = DateTime.Now.Subtract(new TimeSpan(4, 9, 19)), EndDateTime = DateTime.Now, ReportId = selectedObjects[2].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 4", StartDateTime = DateTime.Now.Subtract(new TimeSpan(5, 15, 7)), EndDateTime = DateTime.Now, ReportId = selectedObjects[3].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 4", StartDateTime = DateTime.Now.Subtract(new TimeSpan(6, 32, 4)), EndDateTime = DateTime.Now, ReportId = selectedObjects[3].ToString() });
            SlowestReports.Add(new ReportMetadata { ReportName = "Report 6", StartDateTime = DateTime.Now.Subtract(new TimeSpan(7, 5, 1)), EndDateTime = DateTime.Now, ReportId = selectedObjects[5].ToString() });
        }

        #endregion

        #region [ Protected Methods ]

        /// <summary>
        /// Ignores a null argument and otherwise raises ErrorEncountered with this view model as
        /// the sender.
        /// </summary>
        protected virtual void OnError(ErrorEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            ErrorEncountered?.Invoke(this, e);
        }

        /// <summary>
        /// Ignores a null argument and otherwise raises StatusUpdated with this view model as the
        /// sender.
        /// </summary>
        protected virtual void OnStatusUpdated(Common.Events.StatusMessageEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            StatusUpdated?.Invoke(this, e);
        }

        #endregion
    }
}
