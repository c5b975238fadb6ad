/*
 * Lets a user find a SQL Server, instance and database, then tests a connection to it and stores
 * it for report monitoring. DiscoverServers and DiscoverDatabases each run their lookup on a
 * BackgroundWorker with IsBusy set. They then refill the bound collections and preselect the first
 * usable entry, or send an ErrorEncounteredMessage tagged with InstanceId. In every step a
 * selected server, instance or database wins over the matching Custom* text field, and hard-coded
 * defaults fill in when both are empty. MonitorReports builds a ConnectToServerMessage and opens a
 * test SqlConnection. Only when that open succeeds and the version check passes does it store the
 * message in the profile, save it and send it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Linq;
using System.Windows;
using System.Windows.Input;

using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;

using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// View model for exploring database connections.
    /// </summary>
    public class DatabaseConnectionExplorerViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// Connection timeout in seconds, later copied into ConnectTimeoutInSeconds. The
        /// constructor sets it to 30, so a form that never touches it still connects with a bounded
        /// wait.
        /// </summary>
        private Int32 _connectTimeout;

        private String _customDatabaseName;

        private String _customInstanceName;

        private String _customServerName;

        private Boolean _isBusy;

        private Boolean _isDatabaseChosen;

        private Boolean _isStatusPresent;

        private Boolean _isSuccessfullyConnectedToDatabase;

        /// <summary>
        /// Starts true, so discovery and connection use integrated security until the user switches
        /// it off; UserName and Password are still passed along either way.
        /// </summary>
        private Boolean _isWindowsAuthentication = true;

        private String _password;

        private Database _selectedDatabase;

        private DatabaseServer _selectedDatabaseServer;

        private String _selectedInstance;

        private String _statusMessage;

        private String _userName;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseConnectionExplorerViewModel"/> class.
        /// </summary>
        public DatabaseConnectionExplorerViewModel()
        {
            // The collections are created once and exposed with private setters. Bindings keep
            // these same instances, which is why the discovery callbacks Clear and refill them
            // instead of assigning new collections.
            DatabaseServers = new ObservableCollection<DatabaseServer>();
            DatabaseInstances = new ObservableCollection<String>();
            Databases = new ObservableCollection<Database>();

            // The connect button runs MonitorReports. None of these RelayCommands has a
            // CanExecute, so each can be invoked while IsBusy is true.
            ConnectCommand = new RelayCommand(MonitorReports);
            DiscoverDatabasesCommand = new RelayCommand(DiscoverDatabases);
            DiscoverServersCommand = new RelayCommand(DiscoverServers);

            _connectTimeout = 30;
        }

        /// <summary>
        /// Gets the collection of database instances.
        /// </summary>
        /// <value>
        /// Collection of database instances.
        /// </value>
        public ObservableCollection<String> DatabaseInstances { get; private set; }

        /// <summary>
        /// Gets the collection of databases.
        /// </summary>
        /// <value>
        /// Collection of databases.
        /// </value>
        public ObservableCollection<Database> Databases { get; private set; }

        /// <summary>
        /// Gets the collection of database severs.
        /// </summary>
        /// <value>
        /// Collection of database servers.
        /// </value>
        public ObservableCollection<DatabaseServer> DatabaseServers { get; private set; }

        /// <summary>
        /// Gets the selected database full path.
        /// </summary>
        /// <value>
        /// The selected database full path.
        /// </value>
        public String SelectedDatabaseFullPath
        {
            // Builds a display path from the current selections only; the Custom* fields are not
            // consulted here.
            get
            {
                // A missing server, or one whose name is blank, falls back to "LOCALHOST".
                String path = SelectedDatabaseServer != null && !String.IsNullOrWhiteSpace(SelectedDatabaseServer.ServerName)
                                  ? SelectedDatabaseServer.ServerName
                                  : "LOCALHOST";

                // The instance segment is added only when one is selected. For server "SRV" with
                // instance "INST" this gives "SRV\INST"; without an instance it stays "SRV".
                if (!String.IsNullOrWhiteSpace(SelectedInstance))
                {
                    path += "\\" + SelectedInstance;
                }

                // The database segment is always added and defaults to "msdb". So no selections at
                // all gives "LOCALHOST\msdb", and server "SRV" with database "ReportServer" and no
                // instance gives "SRV\ReportServer".
                path += "\\" + (SelectedDatabase != null && !String.IsNullOrWhiteSpace(SelectedDatabase.DatabaseName)
                                    ? SelectedDatabase.DatabaseName
                                    : "msdb");

                return path;
            }
        }

        /// <summary>
        /// Gets or sets the connect timeout.
        /// </summary>
        /// <value>
        /// The connect timeout.
        /// </value>
        public Int32 ConnectTimeout
        {
            get
            {
                return _connectTimeout;
            }

            set
            {
                // Returning on an unchanged value keeps PropertyChanged from firing again when a
                // binding writes back the value it just read. The other setters in this class
                // follow the same pattern.
                if (_connectTimeout == value)
                {
                    return;
                }

                _connectTimeout = value;
                RaisePropertyChanged("ConnectTimeout");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is busy.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is busy; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsBusy
        {
            get
            {
                return _isBusy;
            }

            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is database chosen.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is database chosen; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsDatabaseChosen
        {
            get
            {
                return _isDatabaseChosen;
            }

            set
            {
                if (_isDatabaseChosen == value)
                {
                    return;
                }

                _isDatabaseChosen = value;
                RaisePropertyChanged("IsDatabaseChosen");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is status present.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is status present; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsStatusPresent
        {
            get
            {
                return _isStatusPresent;
            }

            set
            {
                if (_isStatusPresent == value)
                {
                    return;
                }

                _isStatusPresent = value;
                RaisePropertyChanged("IsStatusPresent");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is windows authentication.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is windows authentication; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsWindowsAuthentication
        {
            get
            {
                return _isWindowsAuthentication;
            }

            set
            {
                if (_isWindowsAuthentication == value)
                {
                    return;
                }

                _isWindowsAuthentication = value;
                RaisePropertyChanged("IsWindowsAuthentication");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is successfully connected to database.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is successfully connected to database; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsSuccessfullyConnectedToDatabase
        {
            get
            {
                return _isSuccessfullyConnectedToDatabase;
            }

            set
            {
                if (_isSuccessfullyConnectedToDatabase == value)
                {
                    return;
                }

                _isSuccessfullyConnectedToDatabase = value;
                RaisePropertyChanged("IsSuccessfullyConnectedToDatabase");
            }
        }

        /// <summary>
        /// Gets or sets the password.
        /// </summary>
        /// <value>
        /// The password.
        /// </value>
        public String Password
        {
            get
            {
                return _password;
            }

            set
            {
                if (_password == value)
                {
                    return;
                }

                _password = value;
                RaisePropertyChanged("Password");
            }
        }

        /// <summary>
        /// Gets or sets the selected database server.
        /// </summary>
        /// <value>
        /// The selected database server.
        /// </value>
        public DatabaseServer SelectedDatabaseServer
        {
            get
            {
                return _selectedDatabaseServer;
            }

            set
            {
                // Changing the server does not clear SelectedInstance or SelectedDatabase. Callers
                // that switch servers have to reset those themselves if they must match.
                if (_selectedDatabaseServer == value)
                {
                    return;
                }

                _selectedDatabaseServer = value;
                RaisePropertyChanged("SelectedDatabaseServer");
            }
        }

        /// <summary>
        /// Gets or sets the selected instance.
        /// </summary>
        /// <value>
        /// The selected instance.
        /// </value>
        public String SelectedInstance
        {
            get
            {
                return _selectedInstance;
            }

            set
            {
                if (_selectedInstance == value)
                {
                    return;
                }

                _selectedInstance = value;
                RaisePropertyChanged("SelectedInstance");
            }
        }

        /// <summary>
        /// Gets or sets the selected database.
        /// </summary>
        /// <value>
        /// The selected database.
        /// </value>
        public Database SelectedDatabase
        {
            get
            {
                return _selectedDatabase;
            }

            set
            {
                if (_selectedDatabase == value)
                {
                    return;
                }

                _selectedDatabase = value;
                RaisePropertyChanged("SelectedDatabase");
            }
        }

        /// <summary>
        /// Gets or sets the name of the custom database.
        /// </summary>
        /// <value>
        /// The name of the custom database.
        /// </value>
        public String CustomDatabaseName
        {
            get
            {
                return _customDatabaseName;
            }

            set
            {
                if (_customDatabaseName == value)
                {
                    return;
                }

                _customDatabaseName = value;
                RaisePropertyChanged("CustomDatabaseName");
            }
        }

        /// <summary>
        /// Gets or sets the name of the custom instance.
        /// </summary>
        /// <value>
        /// The name of the custom instance.
        /// </value>
        public String CustomInstanceName
        {
            get
            {
                return _customInstanceName;
            }

            set
            {
                if (_customInstanceName == value)
                {
                    return;
                }

                _customInstanceName = value;
                RaisePropertyChanged("CustomInstanceName");
            }
        }

        /// <summary>
        /// Gets or sets the name of the custom server.
        /// </summary>
        /// <value>
        /// The name of the custom server.
        /// </value>
        public String CustomServerName
        {
            get
            {
                return _customServerName;
            }

            set
            {
                if (_customServerName == value)
                {
                    return;
                }

                _customServerName = value;
                RaisePropertyChanged("CustomServerName");
            }
        }

        /// <summary>
        /// Gets or sets the status message.
        /// </summary>
        /// <value>
        /// The status message.
        /// </value>
        public String StatusMessage
        {
            get
            {
                return _statusMessage;
            }

            set
            {
                if (_statusMessage == value)
                {
                    return;
                }

                _statusMessage = value;
                RaisePropertyChanged("StatusMessage");
            }
        }

        /// <summary>
        /// Gets or sets the username.
        /// </summary>
        /// <value>
        /// The username.
        /// </value>
        public String UserName
        {
            get
            {
                return _userName;
            }

            set
            {
                if (_userName == value)
                {
                    return;
                }

                _userName = value;
                RaisePropertyChanged("UserName");
            }
        }

        /// <summary>
        /// Gets the connect command.
        /// </summary>
        /// <value>
        /// The connect command.
        /// </value>
        public ICommand ConnectCommand { get; private set; }

        /// <summary>
        /// Gets the discover servers command.
        /// </summary>
        /// <value>
        /// The discover servers command.
        /// </value>
        public ICommand DiscoverServersCommand { get; private set; }

        /// <summary>
        /// Gets the discover databases command.
        /// </summary>
        /// <value>
        /// The discover databases command.
        /// </value>
        public ICommand DiscoverDatabasesCommand { get; private set; }

        private void DiscoverServers()
        {
            // IsBusy is cleared on every path of the completion handler, including errors and a
            // null result, so the busy indicator cannot stay on after a finished search.
            IsBusy = true;

            using (var worker = new BackgroundWorker())
            {
                worker.DoWork +=
                    (sender, args) =>
                        {
                            // The search runs on a worker thread and is given the current
                            // authentication choice and credentials. Whatever it returns becomes
                            // args.Result for the completion handler.
                            var sqlServerEnumerator = new SqlServerEnumerator();
                            args.Result = sqlServerEnumerator.PerformServerSearch(IsWindowsAuthentication, UserName, Password);
                        };

                worker.RunWorkerCompleted +=
                    (sender, args) =>
                        {
                            // BackgroundWorker puts any exception thrown by DoWork into args.Error
                            // instead of letting it propagate. Reading args.Result in that case
                            // would throw, so the error branch has to come first.
                            if (args.Error != null)
                            {
                                // A failed search is reported through the messenger and clears IsBusy.
                                Messenger.Default.Send(
                                    new ErrorEncounteredMessage
                                        {
                                            Exception = args.Error,
                                            Message = args.Error.Message,
                                            Severity = "Error",
                                            StackTrace = args.Error.StackTrace,
                                            Title = "Error"
                                        }, InstanceId);
                                IsBusy = false;
                                return;
                            }

                            // The cast with "as" yields null both when the search returned null
                            // and when it returned some other type; either case simply ends the
                            // busy state and leaves the current list untouched.
                            var result = args.Result as IEnumerable<DatabaseServer>;
                            if (result == null)
                            {
                                IsBusy = false;
                                return;
                            }

                            // The previous results are dropped only once a new result is in hand,
                            // so a failed search keeps the old list visible.
                            DatabaseServers.Clear();
                            foreach (var databaseServer in result)
                            {
                                DatabaseServers.Add(databaseServer);
                            }

                            // With an empty result the earlier SelectedDatabaseServer and
                            // SelectedInstance stay as they were, even though the list is now
                            // empty.
                            if (DatabaseServers.Count > 0)
                            {
                                SelectedDatabaseServer = DatabaseServers[0];
                                // The first instance is chosen only when the server reports some.
                                // If it reports none, SelectedInstance keeps whatever value it had
                                // before.
                                if (SelectedDatabaseServer.Instances != null &&
                                    SelectedDatabaseServer.Instances.Any())
                                {
                                    SelectedInstance = SelectedDatabaseServer.Instances.First();
                                }
                            }

                            IsBusy = false;
                        };

                // The completion handler is raised through the synchronization context captured
                // here. When started from the WPF UI thread, the ObservableCollection and property
                // updates therefore happen on that thread.
                worker.RunWorkerAsync();
            }
        }

        private void DiscoverDatabases()
        {
            IsBusy = true;

            using (var worker = new BackgroundWorker())
            {
                worker.DoWork +=
                    (sender, args) =>
                        {
                            // A selected server is used as is, so in that case the Custom* fields,
                            // credentials and timeout on the form do not affect the lookup. Only
                            // when nothing is selected is a server built from the form, named
                            // CustomServerName or "LOCALHOST".
                            DatabaseServer databaseServer = SelectedDatabaseServer ?? new DatabaseServer
                                                                        {
                                                                            ServerName =
                                                                                !String.IsNullOrWhiteSpace(CustomServerName)
                                                                                    ? CustomServerName
                                                                                    : "LOCALHOST",
                                                                            IsWindowsAuthentication =
                                                                                IsWindowsAuthentication,
                                                                            UserName = UserName,
                                                                            Password = Password,
                                                                            ConnectTimeoutInSeconds = ConnectTimeout
                                                                        };

                            // A selected instance wins, even an empty string, because only null
                            // falls through. A blank custom instance becomes null, which leaves
                            // LoadDatabases with no instance to use.
                            String instance = SelectedInstance ??
                                              (!String.IsNullOrWhiteSpace(CustomInstanceName)
                                                   ? CustomInstanceName
                                                   : null);

                            // The loader's result is handed to the completion handler through
                            // args.Result, as in DiscoverServers.
                            args.Result = SqlDatabaseEnumerator.LoadDatabases(databaseServer, instance);
                        };

                worker.RunWorkerCompleted +=
                    (sender, args) =>
                        {
                            if (args.Error != null)
                            {
                                Messenger.Default.Send(
                                    new ErrorEncounteredMessage
                                        {
                                            Exception = args.Error,
                                            Message = args.Error.Message,
                                            Severity = "Error",
                                            StackTrace = args.Error.StackTrace,
                                            Title = "Error"
                                        }, InstanceId);
                                IsBusy = false;
                                return;
                            }

                            // A null or non-database result stops here with IsBusy cleared and the
                            // previous Databases list kept.
                            var result = args.Result as IEnumerable<Database>;
                            if (result == null)
                            {
                                IsBusy = false;
                                return;
                            }

                            // Databases is replaced wholesale. A previously selected Database
                            // object may no longer be in the list until the next assignment below.
                            Databases.Clear();
                            foreach (Database database in result)
                            {
                                Databases.Add(database);
                            }

                            // The first database whose IsDisabled is false is selected. If the
                            // list is empty or every entry is disabled, SelectedDatabase becomes
                            // null and MonitorReports falls back to CustomDatabaseName.
                            SelectedDatabase = Databases.FirstOrDefault(x => x.IsDisabled == false);

                            IsBusy = false;
                        };

                worker.RunWorkerAsync();
            }
        }

        private void MonitorReports()
        {
            // The server comes from the selection if one exists, otherwise from the custom field.
            // A selected server whose name is blank still ends up as "LOCALHOST" through the check
            // that follows.
            String selectedServerName = SelectedDatabaseServer != null
                                            ? SelectedDatabaseServer.ServerName
                                            : CustomServerName;

            if (String.IsNullOrWhiteSpace(selectedServerName))
            {
                selectedServerName = "LOCALHOST";
            }

            // The default database here is "ReportServer", unlike the "msdb" shown by
            // SelectedDatabaseFullPath. With nothing chosen, the path display and the actual
            // connection name different databases.
            String selectedDatabase = SelectedDatabase != null ? SelectedDatabase.DatabaseName : CustomDatabaseName;
            if (String.IsNullOrWhiteSpace(selectedDatabase))
            {
                selectedDatabase = "ReportServer";
            }

            // Unlike DiscoverDatabases, a whitespace CustomInstanceName is passed through
            // unchanged, because only a null SelectedInstance triggers the fallback.
            var connectToServerMessage = new ConnectToServerMessage
                {
                    Server = selectedServerName,
                    Instance = SelectedInstance ?? CustomInstanceName,
                    Database = selectedDatabase,
                    IsWindowsAuthentication = IsWindowsAuthentication,
                    Password = Password,
                    UserName = UserName,
                    ConnectTimeoutInSeconds = ConnectTimeout
                };

            try
            {
                // The connection is opened only as a test and is disposed at the end of the using
                // block. The message itself, not this connection, is what gets stored and sent.
                using (var conn = new SqlConnection(connectToServerMessage.FormulateConnectionString()))
                {
                    conn.Open();
                    
                    // A server whose version string starts with "09." gets a message box.
                    // Returning from inside the using skips the save and the send, so nothing is
                    // recorded for it.
                    if (conn.ServerVersion != null &&
                        conn.ServerVersion.StartsWith("09.", StringComparison.OrdinalIgnoreCase))
                    {
                        MessageBox.Show("Please choose a 2008 or later report server.");
                        return;
                    }
                }
            }
            catch (System.Data.EntityException ex)
            {
                // Connection failures are reported through the messenger with InstanceId and end
                // the method, so the profile is not changed. Exceptions of other types are not
                // caught here.
                Messenger.Default.Send(
                    new ErrorEncounteredMessage
                    {
                        Exception = ex,
                        Message = ex.Message,
                        Severity = "Error",
                        StackTrace = ex.StackTrace,
                        Title = "Error"
                    }, InstanceId);

                return;
            }
            catch (SqlException ex)
            {
                Messenger.Default.Send(
                    new ErrorEncounteredMessage
                        {
                            Exception = ex,
                            Message = ex.Message,
                            Severity = "Error",
                            StackTrace = ex.StackTrace,
                            Title = "Error"
                        }, InstanceId);

                return;
            }

            // The profile keeps the full message, credentials included, as the last used report
            // database, and Save persists it before anyone hears of the change.
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.LastUsedReportDatabase = connectToServerMessage;
            SsrsMonitoringConsoleProfileManager.Save();

            // The message is sent with InstanceId, the same token used for errors in this class,
            // only after the connection test and the save have both succeeded.
            Messenger.Default.Send(connectToServerMessage, InstanceId);
        }
    }
}
