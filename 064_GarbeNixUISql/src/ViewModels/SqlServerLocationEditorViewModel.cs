using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Controls;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.ViewModels
{
    /// <summary>
    /// This view model provides a view model that allows the user to edit the location of a specific SQL Server database instance. It also
    /// provides an API that allows users to select databases specific to the given server.
    /// </summary>
    internal class SqlServerLocationEditorViewModel : ViewModelBase
    {
        #region Constants

        /// <summary>
        /// The <see cref="ChildItemsLoader" /> property's name.
        /// </summary>
        public const string ChildItemsLoaderPropertyName = "ChildItemsLoader";

        /// <summary>
        /// The <see cref="ChildItemsName" /> property's name.
        /// </summary>
        public const string ChildItemsNamePropertyName = "ChildItemsName";

        /// <summary>
        /// The <see cref="ChildItemsVisible" /> property's name.
        /// </summary>
        public const string ChildItemsVisiblePropertyName = "ChildItemsVisible";

        /// <summary>
        /// The <see cref="ConnectionString" /> property's name.
        /// </summary>
        public const string ConnectionStringPropertyName = "ConnectionString";

        /// <summary>
        /// The <see cref="IntegratedSecurityAllowed"/> property's name.
        /// </summary>
        public const string IntegratedSecurityAllowedPropertyName = "IntegratedSecurityAllowed";

        /// <summary>
        /// The <see cref="Password" /> property's name.
        /// </summary>
        public const string PasswordPropertyName = "Password";

        /// <summary>
        /// The <see cref="SelectedChildItemName" /> property's name.
        /// </summary>
        public const string SelectedChildItemNamePropertyName = "SelectedChildItemName";

        /// <summary>
        /// The <see cref="SqlServerSecurityAllowed"/> property's name.
        /// </summary>
        public const string SqlServerSecurityAllowedPropertyName = "SqlServerSecurityAllowed";

        /// <summary>
        /// The <see cref="FindLocalServersEnabled"/> property's name.
        /// </summary>
        private const string FindLocalServersEnabledPropertyName = "FindLocalServersEnabled";

        /// <summary>
        /// The <see cref="SecurityModeChoiceAvailable"/> property's name.
        /// </summary>
        private const string SecurityModeChoiceAvailablePropertyName = "SecurityModeChoiceAvailable";

        #endregion

        /// <summary>
        /// This type edits a server, a security mode, credentials and an optional child item such
        /// as a database, and composes them into a connection string.
        /// </summary>
        private readonly IDialogProvider _dialogProvider;
        private readonly IDispatcher _dispatcher;
        private Func<string, IEnumerable<string>> _childItemsLoader;
        private bool _childItemsLoading;
        private string _childItemsName;
        private bool _childItemsVisible;
        /// <summary>
        /// Every option starts allowed and the security-mode choice starts available; the
        /// constructor then switches integrated security on.
        /// </summary>
        private bool _findLocalServersEnabled = true;
        private bool _integratedSecurityAllowed = true;
        private bool _integratedSecurityMode;
        private bool _parsingConnectionString;
        private string _password;
        private bool _searchActive;
        private string _selectedChildItemName;
        private string _serverName;
        private bool _securityModeChoiceAvailable = true;
        private bool _sqlServerSecurityAllowed = true;
        private string _userName;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerLocationEditorViewModel" /> class.
        /// </summary>
        /// <param name="dispatcher">The <see cref="IDispatcher"/> used to dispatch work.</param>
        /// <param name="dialogProvider">The <see cref="IDialogProvider"/> used to provide dialogs.</param>
        /// <exception cref="ArgumentNullException">Thrown if either <paramref name="dispatcher"/> or <paramref name="dialogProvider"/> is <c>null</c>.</exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed")]
        public SqlServerLocationEditorViewModel(IDispatcher dispatcher, IDialogProvider dialogProvider)
        {
            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            _dispatcher = dispatcher;
            _dialogProvider = dialogProvider;

            DatabaseNames = new ObservableCollection<string>();
            // The HashSet drops only exact duplicates, as its default comparer is case-sensitive;
            // names added later are compared ignoring case.
            ServerNames = new ObservableCollection<string>(new HashSet<string>(SqlServerEnumerator.Servers));
            ChildItems = new ObservableCollection<string>();

            // Searching is disabled while a search runs; the SearchActive setter raises
            // CanExecuteChanged so the button follows it.
            FindLocalServersCommand = new RelayCommand(FindLocalServers, () => !SearchActive);
            SetIntegratedSecurityModeCommand = new RelayCommand(SetIntegratedSecurityMode);
            SetSqlServerSecurityModeCommand = new RelayCommand(SetSqlServerSecurityMode);

            // This goes through the property rather than the field, so the change from the field's
            // default false runs ServerModified and raises its notifications.
            IntegratedSecurityMode = true;
        }

        /// <summary>
        /// Gets the child items.
        /// </summary>
        /// <value>
        /// The child items.
        /// </value>
        public ObservableCollection<string> ChildItems
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value indicating whether or not the child items have been loaded.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not the child items have been loaded.
        /// </value>
        public bool ChildItemsLoaded
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the child items loader.
        /// </summary>
        /// <value>
        /// The child items loader.
        /// </value>
        public Func<string, IEnumerable<string>> ChildItemsLoader
        {
            get
            {
                return _childItemsLoader;
            }

            set
            {
                if (_childItemsLoader == value)
                {
                    return;
                }

                _childItemsLoader = value;
                // A different loader would give different items, so the items loaded by the
                // previous one are dropped.
                ClearChildItems();
                RaisePropertyChanged(ChildItemsLoaderPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not the child items are loading.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not the child items are loading.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "It's used")]
        public bool ChildItemsLoading
        {
            get
            {
                return _childItemsLoading;
            }

            set
            {
                if (_childItemsLoading == value)
                {
                    return;
                }

                _childItemsLoading = value;
                RaisePropertyChanged("ChildItemsLoading");
            }
        }

        /// <summary>
        /// Gets or sets the name of the child items.
        /// </summary>
        /// <value>
        /// The name of the child items.
        /// </value>
        public string ChildItemsName
        {
            get
            {
                return _childItemsName;
            }

            set
            {
                if (_childItemsName == value)
                {
                    return;
                }

                _childItemsName = value;
                RaisePropertyChanged(ChildItemsNamePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not child items should be shown.
        /// </summary>
        /// <value>
        /// A value indicating whether or not child items should be shown.
        /// </value>
        public bool ChildItemsVisible
        {
            get
            {
                return _childItemsVisible;
            }

            set
            {
                if (_childItemsVisible == value)
                {
                    return;
                }

                _childItemsVisible = value;
                if (!_childItemsVisible)
                {
                    // Hiding the child items clears them; showing them again does not reload them,
                    // as that is left to LoadChildItems.
                    ClearChildItems();
                }

                RaisePropertyChanged(ChildItemsVisiblePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the connection string.
        /// </summary>
        /// <value>
        /// The connection string.
        /// </value>
        public string ConnectionString
        {
            get
            {
                // The string is rebuilt from the current fields on each read and never stored. A
                // null server becomes an empty data source. Example: ServerName "db1" with
                // integrated security gives "Data Source=db1;Integrated Security=True".
                var builder = new SqlConnectionStringBuilder
                    {
                        DataSource = ServerName ?? string.Empty
                    };

                if (_integratedSecurityMode)
                {
                    builder.IntegratedSecurity = true;
                }
                else
                {
                    builder.UserID = UserName;
                    builder.Password = Password;
                }

                return builder.ToString();
            }

            set
            {
                // While parsing, several setters run in a row; this flag stops each of them from
                // raising ConnectionString changed. The finally block clears the flag even when a
                // setter throws.
                _parsingConnectionString = true;
                try
                {
                    if (!string.IsNullOrEmpty(value))
                    {
                        // Try to get a connection string builder from the given connection string.
                        try
                        {
                            // A string that cannot be parsed throws one of the exceptions caught
                            // below, and control falls through to the reset to defaults.
                            var builder = new SqlConnectionStringBuilder(value);

                            // If the server name doesn't appear in the server list, add it.
                            if (!ServerNames.Any(x => string.Equals(builder.DataSource, x, StringComparison.OrdinalIgnoreCase)))
                            {
                                // The server is added to the list before ServerName is set, so the
                                // list already holds the value when the selection changes.
                                ServerNames.Add(builder.DataSource);
                            }

                            ServerName = builder.DataSource;
                            IntegratedSecurityMode = builder.IntegratedSecurity;
                            UserName = builder.UserID;
                            Password = builder.Password;

                            // A successful parse returns here and skips the reset; the finally
                            // block still clears the flag. SelectedChildItemName is left as it
                            // was.
                            return;
                        }
                        catch (KeyNotFoundException)
                        {
                        }
                        catch (FormatException)
                        {
                        }
                        catch (ArgumentException)
                        {
                        }
                    }

                    // An empty or unparsable string resets every field. Setting
                    // SelectedChildItemName first adds it to ChildItems, but any later setter that
                    // changes its value clears ChildItems again.
                    SelectedChildItemName = string.Empty;
                    IntegratedSecurityMode = true;
                    ServerName = string.Empty;
                    UserName = string.Empty;
                    Password = string.Empty;
                }
                finally
                {
                    _parsingConnectionString = false;
                }
            }
        }

        /// <summary>
        /// Gets the database names.
        /// </summary>
        /// <value>
        /// The database names.
        /// </value>
        public ObservableCollection<string> DatabaseNames
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the find local servers command.
        /// </summary>
        /// <value>
        /// The find local servers command.
        /// </value>
        public RelayCommand FindLocalServersCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not the find local servers command is enabled.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not the find local servers command is enabled.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool FindLocalServersEnabled
        {
            get
            {
                return _findLocalServersEnabled;
            }

            set
            {
                if (_findLocalServersEnabled == value)
                {
                    return;
                }

                _findLocalServersEnabled = value;
                RaisePropertyChanged(FindLocalServersEnabledPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not integrated security is allowed.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not integrated security is allowed.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool IntegratedSecurityAllowed
        {
            get
            {
                return _integratedSecurityAllowed;
            }

            set
            {
                if (_integratedSecurityAllowed == value)
                {
                    return;
                }

                _integratedSecurityAllowed = value;

                // At least one security mode must stay allowed, and the mode in use must be an
                // allowed one.
                if (!_integratedSecurityAllowed)
                {
                    // If integrated security is not allowed, then SQL Server security must be allowed.  Also, if integrated security
                    // is not allowed, SQL Server security must be in use.
                    SqlServerSecurityAllowed = true;
                    IntegratedSecurityMode = false;
                }

                // The user gets a choice only when both modes are allowed.
                SecurityModeChoiceAvailable = _integratedSecurityAllowed && _sqlServerSecurityAllowed;
                RaisePropertyChanged(IntegratedSecurityAllowedPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not integrated security is enabled.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not integrated security is enabled.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool IntegratedSecurityMode
        {
            get
            {
                return _integratedSecurityMode;
            }

            set
            {
                if (_integratedSecurityMode == value)
                {
                    return;
                }

                // ServerModified runs before the field changes, clearing names loaded with the old
                // credentials.
                ServerModified();
                _integratedSecurityMode = value;
                RaiseConnectionStringChanged();
                RaisePropertyChanged("IntegratedSecurityMode");
                // SqlServerSecurityMode is derived from this field and has no setter, so its
                // notification is raised here.
                RaisePropertyChanged("SqlServerSecurityMode");
            }
        }

        /// <summary>
        /// Gets or sets the password.
        /// </summary>
        /// <value>
        /// The password.
        /// </value>
        public string Password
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
                ServerModified();
                RaiseConnectionStringChanged();
                RaisePropertyChanged(PasswordPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not a search is active.
        /// </summary>
        /// <value>
        ///   <c>true</c> if search active; otherwise, <c>false</c>.
        /// </value>
        public bool SearchActive
        {
            get
            {
                return _searchActive;
            }

            set
            {
                if (_searchActive == value)
                {
                    return;
                }

                _searchActive = value;
                FindLocalServersCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged("SearchActive");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not the user can select the security mode.
        /// </summary>
        /// <value>
        ///   <c>true</c> if security mode choice is available; otherwise, <c>false</c>.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool SecurityModeChoiceAvailable
        {
            get
            {
                return _securityModeChoiceAvailable;
            }

            set
            {
                if (_securityModeChoiceAvailable == value)
                {
                    return;
                }

                _securityModeChoiceAvailable = value;
                RaisePropertyChanged(SecurityModeChoiceAvailablePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the name of the selected child item.
        /// </summary>
        /// <value>
        /// The name of the selected child item.
        /// </value>
        public string SelectedChildItemName
        {
            get
            {
                return _selectedChildItemName;
            }

            set
            {
                if (_selectedChildItemName == value)
                {
                    return;
                }

                _selectedChildItemName = value;
                // The selected name is added to ChildItems when missing, so a name taken from a
                // saved connection can be shown before any items are loaded.
                if (!ChildItems.Contains(_selectedChildItemName))
                {
                    ChildItems.Add(_selectedChildItemName);
                }

                RaisePropertyChanged(SelectedChildItemNamePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the name of the server.
        /// </summary>
        /// <value>
        /// The name of the server.
        /// </value>
        public string ServerName
        {
            get
            {
                return _serverName;
            }

            set
            {
                if (_serverName == value)
                {
                    return;
                }

                _serverName = value;
                ServerModified();
                RaiseConnectionStringChanged();
                RaisePropertyChanged("ServerName");
            }
        }

        /// <summary>
        /// Gets the server names.
        /// </summary>
        /// <value>
        /// The server names.
        /// </value>
        public ObservableCollection<string> ServerNames
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the set integrated security mode command.
        /// </summary>
        /// <value>
        /// The set integrated security mode command.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public RelayCommand SetIntegratedSecurityModeCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the set SQL Server security mode command.
        /// </summary>
        /// <value>
        /// The set SQL Server security mode command.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public RelayCommand SetSqlServerSecurityModeCommand
        {
            get;
            private set;
        }
        
        /// <summary>
        /// Gets or sets a value indicating whether or not SQL Server security is allowed.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not SQL Server security is allowed.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool SqlServerSecurityAllowed
        {
            get
            {
                return _sqlServerSecurityAllowed;
            }

            set
            {
                if (_sqlServerSecurityAllowed == value)
                {
                    return;
                }

                _sqlServerSecurityAllowed = value;

                // If only integrated security is allowed, then use integrated security.
                if (!_sqlServerSecurityAllowed)
                {
                    IntegratedSecurityMode = true;
                }

                SecurityModeChoiceAvailable = _integratedSecurityAllowed && _sqlServerSecurityAllowed;
                RaisePropertyChanged(SqlServerSecurityAllowedPropertyName);
            }
        }

        /// <summary>
        /// Gets a value indicating whether or not SQL Server security is enabled.
        /// </summary>
        /// <value>
        ///   A value indicating whether or not SQL Server security is enabled.
        /// </value>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Called from XAML")]
        public bool SqlServerSecurityMode
        {
            get
            {
                return !_integratedSecurityMode;
            }
        }

        /// <summary>
        /// Gets or sets the name of the user.
        /// </summary>
        /// <value>
        /// The name of the user.
        /// </value>
        public string UserName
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
                ServerModified();
                RaiseConnectionStringChanged();
                RaisePropertyChanged("UserName");
            }
        }

        /// <summary>
        /// Checks the validity of the entered values. If any data is left blank or invalid, or the server cannot be reached,
        /// this function will return an invalid result. Otherwise, it will return a valid result.
        /// </summary>
        /// <returns>
        /// A valid result if the contents of the controls on the editor are valid; otherwise, an invalid result with a message.
        /// </returns>
        public ValidationResult CheckValidity()
        {
            // The cheap local checks run first; the connection test runs only after they pass.
            if (string.IsNullOrEmpty(ServerName))
            {
                return ValidationResult.Invalid(Properties.Strings.ServerLocationEditorViewModel_No_server_was_selected__Please_select_or_enter_the_name_of_a_server_);
            }

            // If integrated security is not used, the user name must be filled in
            if ((string.IsNullOrEmpty(UserName) && !_integratedSecurityMode))
            {
                return ValidationResult.Invalid(Properties.Strings.ServerLocationEditorViewModel_No_user_name_was_entered__Please_either_connect_with_integrated_security_or_enter_a_user_name_);
            }

            // Make sure that the correct child item is selected (if necessary)
            if ((ChildItemsVisible) && string.IsNullOrEmpty(SelectedChildItemName))
            {
                return ValidationResult.Invalid(
                    string.Format(CultureInfo.CurrentCulture, Strings.SqlServerLocationEditorViewModel_No__0__was_selected__Please_choose_a__0__, ChildItemsName.ToLower(CultureInfo.CurrentCulture)));
            }

            ConnectivityTestResult testResult = ConnectivityTester.TestConnection(ConnectionString);

            if (testResult.Status == ConnectivityTestStatus.PasswordChangeRequired)
            {
                // On an invalid password the user may set a new one. Storing it through Password
                // clears loaded names and items, and the connection is tested once more. If the
                // dialog is cancelled, the first result stands and is reported below.
                using (var changePasswordControl = new DatabaseConnectorChangePassword(ConnectionString))
                {
                    if (changePasswordControl.ShowDialog() == DialogResult.OK)
                    {
                        Password = changePasswordControl.NewPassword;
                        testResult = ConnectivityTester.TestConnection(ConnectionString);
                    }
                }
            }

            // Only ConnectedOk counts as success; every other status, including one after a
            // password change, is reported with the tester's message.
            if (testResult.Status != ConnectivityTestStatus.ConnectedOk)
            {
                return ValidationResult.Invalid(string.Format(CultureInfo.CurrentCulture, Strings.ServerLocationEditorViewModel_Could_not_connect_to_the_server___0_____1_, ServerName, testResult.ErrorMessage));
            }

            // At this point, we've got a valid connection, so make sure that we add that server to the list of available servers
            SqlServerEnumerator.AddServerName(ServerName);

            return ValidationResult.Valid;
        }

        /// <summary>
        /// Loads the child items.
        /// </summary>
        /// <param name="onComplete">An action to take on completion.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public void LoadChildItems(Action onComplete)
        {
            // With no loader, or with items already loaded, this returns without calling
            // onComplete.
            if ((ChildItemsLoader == null) || (ChildItemsLoaded))
            {
                return;
            }

            if (string.IsNullOrWhiteSpace(ServerName))
            {
                _dialogProvider.ShowError(Strings.SqlServerLocationEditorViewModel_No_server_selected,
                                          string.Format(CultureInfo.CurrentCulture, Strings.SqlServerLocationEditorViewModel_Please_select_a_server_before_selecting_a__0__, ChildItemsName.ToLower(CultureInfo.InvariantCulture)));
                return;
            }

            // Old items are cleared before loading, so results from an earlier server are never
            // mixed in.
            ClearChildItems();

            ChildItemsLoading = true;
            // The loader runs on a pool thread with the connection string as it was at the start.
            // The continuation runs on the caller's synchronization context, so this must be
            // called from the UI thread for ChildItems to be changed there. The continuation runs
            // whether or not the loader fails.
            Task<IEnumerable<string>>.Factory.StartNew(() => ChildItemsLoader(ConnectionString)).ContinueWith(x => AddChildItems(x, onComplete), TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Adds the child items.
        /// </summary>
        /// <param name="task">The task.</param>
        /// <param name="onComplete">The on complete.</param>
        private void AddChildItems(Task<IEnumerable<string>> task, Action onComplete)
        {
            try
            {
                // Reading Result rethrows a loader failure as AggregateException. On failure
                // onComplete is not raised and ChildItemsLoaded stays false, so a later call tries
                // again.
                task.Result.Each(ChildItems.Add);
                ChildItemsLoaded = true;
                onComplete.Raise();
            }
            catch (AggregateException exception)
            {
                // All inner exception messages are shown, one per line.
                _dialogProvider.ShowError(Strings.SqlServerLocationEditorViewModel_Could_not_load_items,
                    exception.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y));
            }

            // The loading flag is cleared on both the success path and the error path.
            ChildItemsLoading = false;
        }

        /// <summary>
        /// Clears the list of child items. This is called automatically, and should only be called when one knows that the server has been modified.
        /// </summary>
        private void ClearChildItems()
        {
            ChildItems.Clear();
            ChildItemsLoaded = false;
        }

        /// <summary>
        /// Finds local servers.
        /// </summary>
        private void FindLocalServers()
        {
            SearchActive = true;
            // The completion callback is sent to the dispatcher because SearchComplete changes
            // ServerNames, which is bound to the view.
            SqlServerEnumerator.PerformSearch(true, () => _dispatcher.Invoke(SearchComplete));
        }

        /// <summary>
        /// Raises the connection string changed event.
        /// </summary>
        private void RaiseConnectionStringChanged()
        {
            // During a parse of ConnectionString the change is not raised for each field, so the
            // caller that set the string is not told of its own change.
            if (!_parsingConnectionString)
            {
                RaisePropertyChanged(ConnectionStringPropertyName);
            }
        }

        /// <summary>
        /// Handles the completion of a search.
        /// </summary>
        private void SearchComplete()
        {
            // Only servers not already listed are added, compared ignoring case, so a name typed
            // by hand is not repeated in different casing.
            foreach (string serverName in SqlServerEnumerator.Servers.Where(serverName => !ServerNames.Any(x => string.Equals(serverName, x, StringComparison.OrdinalIgnoreCase))))
            {
                ServerNames.Add(serverName);
            }

            SearchActive = false;
        }

        /// <summary>
        /// Called when the server or credentials change. This causes the name list to be cleared.
        /// </summary>
        private void ServerModified()
        {
            // Any change to the server or credentials makes loaded names and child items stale, so
            // both are cleared.
            DatabaseNames.Clear();
            ClearChildItems();
        }

        /// <summary>
        /// Sets the integrated security mode.
        /// </summary>
        private void SetIntegratedSecurityMode()
        {
            IntegratedSecurityMode = true;
        }

        /// <summary>
        /// Sets the SQL Server security mode.
        /// </summary>
        private void SetSqlServerSecurityMode()
        {
            IntegratedSecurityMode = false;
        }
    }
}
