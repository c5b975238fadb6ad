/*
 * Backs an editor where the user picks an SSIS package from a file, a SQL Server package store or
 * an SSIS catalog, and writes the choice into a PackageReferenceAsset. The connection fields
 * (server, catalog, authentication, credentials) are combined into a connection string, and the
 * current source decides whether FilePath or ConnectionString must be set before ConnectCommand
 * can run. Connecting builds a root FileSystemObject, has the ISsisSourceProvider load its
 * children on a background task, and then fills RootItems through the dispatcher. Selecting an
 * item or checking a package password also runs on a background task, with paths briefly replaced
 * by test parameter values and then restored. Those tasks then update the asset and the busy and
 * password flags.
 */
namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data.SqlClient;
    using System.IO;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Threading.Tasks;
    using Common;
    using Common.Enums;
    using Common.Helper;
    using Common.Providers.Ssis;
    using Common.Sql;
    using Common.Sql.Helper;
    using Common.Sql.Interface;
    using Common.Wrappers;
    using Contracts.Core;
    using Core.Helper;
    using Core.Schema;
    using GalaSoft.MvvmLight.Command;
    using UI;
    using UI.Dialog;
    using UI.Helper;
    using UI.Sql.Enums;
    using ConnectionStringHelper = GarbeNix.LegiTest.Core.Helper.ConnectionStringHelper;

    /// <summary>
    /// Holds editor state shared between the UI thread and background tasks; when an asset is set,
    /// it receives source, path, connection string and selection changes as they happen.
    /// </summary>
    public class PackageLocationEditorViewModel : MessengerViewModel
    {
        private readonly ISsisSourceProvider _sourceProvider;
        private const string CommonCatalogName = "SSISDB";
        /// <summary>
        /// Catalog names treated as defaults: a blank initial catalog, or one equal to either name
        /// ignoring case, is replaced when the source changes, while any other name is kept.
        /// </summary>
        private static readonly string[] KnownInitialCatalogValues = { Msdb, Ssisdb };
        private bool _isExternalToProjectScope;
        /// <summary>
        /// The asset being edited; while it is null, the setters only update this view model.
        /// </summary>
        private PackageReferenceAsset _asset;
        private SsisLocationType _source;
        private string _filePath;
        private string _connectionString;
        private string _serverName;
        private string _initialCatalog;
        private const string Msdb = "msdb";
        private const string Ssisdb = "ssisdb";
        private bool _useWindowsAuthentication;
        private string _username;
        private string _password;
        private FileSystemObject _rootLocation;
        private FileSystemObject _selectedItem;
        private bool _isBusy;
        private bool _passwordRequired;
        private bool _passwordValid;
        private bool _passwordInvalid;

        public PackageLocationEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ISsisSourceProvider sourceProvider)
            : base(token, dispatcher, dialogProvider)
        {
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }

            _sourceProvider = sourceProvider;
            // Runs before ConnectCommand exists, so it writes fields directly and passes false;
            // going through the public setters would reach ConnectCommand.RaiseCanExecuteChanged
            // while the command is still null.
            SetDefaultConnectionValues(false);
            // CanConnect decides whether the command is enabled, so the FilePath and
            // ConnectionString setters and TryBuildConnectionString call RaiseCanExecuteChanged to
            // have it checked again.
            ConnectCommand = new RelayCommand(Connect, CanConnect);
            BrowseForFileCommand = new RelayCommand(BrowseForFile);
            // Switching source goes through the Source setter, so it also updates the asset,
            // empties the loaded tree and adjusts the default catalog.
            ChangeSourceCommand = new RelayCommand<SsisLocationType>(x => Source = x);
            CheckPasswordCommand = new RelayCommand(CheckPassword);
            RootItems = new ObservableCollection<FileSystemObject>();
        }

        /// <summary>
        /// Set only by the FilePath setter: true when the effective path is non-blank and is not a
        /// compiled .ispac project.
        /// </summary>
        public bool IsExternalToProjectScope
        {
            get
            {
                return _isExternalToProjectScope;
            }

            set
            {
                if (_isExternalToProjectScope == value)
                {
                    return;
                }

                _isExternalToProjectScope = value;
                RaisePropertyChanged(nameof(IsExternalToProjectScope));
            }
        }

        /// <summary>
        /// Opens a file dialog filtered to SSIS file types; when the call returns false, FilePath
        /// is left unchanged, otherwise the chosen path goes through the FilePath setter.
        /// </summary>
        private void BrowseForFile()
        {
            string path;
            if (FileHandler.GetOpenFileName(out path, "*", "All SSIS files|*.dtsx;*.dtproj;*.sln;*.ispac" +
                "|Package file (*.dtsx)|*.dtsx" +
                "|Integration Services project (*.dtproj)|*.dtproj" +
                "|Solution (*.sln)|*.sln" +
                "|Integration Services compiled project (*.ispac)|*.ispac"
                , "Select source file", null, true, true, IntPtr.Zero))
            {
                FilePath = path;
            }
        }

        public RelayCommand BrowseForFileCommand { get; private set; }

        /// <summary>
        /// A file source needs a non-blank FilePath, and a package store or catalog source needs a
        /// non-blank ConnectionString; any other source value disables connecting.
        /// </summary>
        private bool CanConnect()
        {
            switch (Source)
            {
                case SsisLocationType.File:
                    return !string.IsNullOrWhiteSpace(FilePath);
                case SsisLocationType.SqlServer:
                case SsisLocationType.Catalog:
                    return !string.IsNullOrWhiteSpace(ConnectionString);
                default:
                    return false;
            }
        }

        public SsisLocationType Source
        {
            get
            {
                return _source;
            }
            set
            {
                if (_source == value)
                {
                    return;
                }

                _source = value;
                
                // The new source is copied into the asset as soon as it changes.
                if (_asset != null)
                {
                    _asset.Source = _source;
                }

                // Items loaded from the previous source no longer apply, so the tree is emptied
                // and the user has to connect again.
                RootItems.Clear();

                RaisePropertyChanged(nameof(Source));
                RaisePropertyChanged(nameof(NeedsCredentials));
                // Example: moving from SqlServer to Catalog with catalog msdb changes it to
                // ssisdb, while a custom name such as Sales stays. The field is written directly,
                // so ConnectionString is not rebuilt here.
                SetDefaultInitialCatalogValue(true);
            }
        }

        public string FilePath
        {
            get
            {
                return _filePath;
            }
            set
            {
                if (_filePath == value)
                {
                    return;
                }

                _filePath = value;
                var originalFilePath = _filePath;

                // The raw path is stored in the asset first. If the owning suite supplies a
                // parameter provider for the owning test, a parameter keyed by the asset's
                // UniqueId and OriginalItemPath may replace the path, but only for the scope check
                // below; the asset keeps the raw path.
                if (_asset != null)
                {
                    _asset.OriginalItemPath = _filePath;

                    var parameterProvider = _asset.EffectiveOwningSuite()?.CreateParameterProvider(_asset.EffectiveOwningTest());
                    if (parameterProvider != null)
                    {
                        originalFilePath = parameterProvider.GetTypedParameter(_asset.UniqueId, nameof(_asset.OriginalItemPath), originalFilePath);
                    }
                }

                // Example: "C:\p\Load.dtsx " is trimmed and counts as external, "Build.ISPAC" does
                // not because case is ignored, and a blank path gives false.
                IsExternalToProjectScope = !string.IsNullOrWhiteSpace(originalFilePath) && !originalFilePath.TrimEnd().EndsWith(".ispac", StringComparison.OrdinalIgnoreCase);

                RaisePropertyChanged(nameof(FilePath));
                ConnectCommand.RaiseCanExecuteChanged();
            }
        }

        public string ConnectionString
        {
            get
            {
                return _connectionString;
            }
            set
            {
                if (_connectionString == value)
                {
                    return;
                }

                _connectionString = value;

                // Mirrored into the asset on each change; TryBuildConnectionString writes through
                // this setter, so editing any connection field reaches the asset here.
                if (_asset != null)
                {
                    _asset.ConnectionString = _connectionString;
                }

                RaisePropertyChanged(nameof(ConnectionString));
                ConnectCommand.RaiseCanExecuteChanged();
            }
        }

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
                RaisePropertyChanged(nameof(ServerName));
                // Each connection field setter rebuilds the connection string from all the fields,
                // which keeps the fields and ConnectionString in step.
                TryBuildConnectionString();
            }
        }

        public string InitialCatalog
        {
            get
            {
                return _initialCatalog;
            }
            set
            {
                if (_initialCatalog == value)
                {
                    return;
                }

                _initialCatalog = value;
                RaisePropertyChanged(nameof(InitialCatalog));
                TryBuildConnectionString();
            }
        }

        public bool UseWindowsAuthentication
        {
            get
            {
                return _useWindowsAuthentication;
            }
            set
            {
                if (_useWindowsAuthentication == value)
                {
                    return;
                }

                _useWindowsAuthentication = value;
                RaisePropertyChanged(nameof(UseWindowsAuthentication));
                // The authentication mode decides whether credentials are needed and whether
                // Username and Password go into the rebuilt string.
                RaisePropertyChanged(nameof(NeedsCredentials));
                TryBuildConnectionString();
            }
        }

        public string Username
        {
            get
            {
                return _username;
            }
            set
            {
                if (_username == value)
                {
                    return;
                }

                _username = value;
                RaisePropertyChanged(nameof(Username));
                TryBuildConnectionString();
            }
        }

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
                RaisePropertyChanged(nameof(Password));
                TryBuildConnectionString();
            }
        }

        /// <summary>
        /// Credentials are needed only for the package store and catalog sources, and only when
        /// Windows authentication is off; a file source never needs them.
        /// </summary>
        public bool NeedsCredentials => !UseWindowsAuthentication && (Source == SsisLocationType.Catalog || Source == SsisLocationType.SqlServer);

        public FileSystemObject RootLocation
        {
            get
            {
                return _rootLocation;
            }
            set
            {
                if (_rootLocation == value)
                {
                    return;
                }

                _rootLocation = value;
                RaisePropertyChanged(nameof(RootLocation));
            }
        }

        /// <summary>
        /// Builds the root node for a file source. Its type and display name come from the
        /// parameterized path, but the node is created with FilePath, so ConnectTask can detect the
        /// mapping and translate child paths back. Example: C:\src\Etl.ispac gives
        /// PackageLocation.SsisProject and name Etl.ispac. For a path ending in a separator,
        /// GetFileName is empty, so the whole path becomes the name.
        /// </summary>
        private void CreateRootFileObject()
        {
            var originalFilePath = GetParameterValue(() => _asset.OriginalItemPath, FilePath);
            var extension = Path.GetExtension(originalFilePath);
            var fileSystemObjectType = FileSystemObjectType.File;
            var packageLocation = PackageLocation.FileSystem;
            // Without an extension, the node stays a plain file in the file system.
            if (!string.IsNullOrEmpty(extension))
            {
                if (string.Equals(extension, ".ispac", StringComparison.OrdinalIgnoreCase))
                {
                    packageLocation = PackageLocation.SsisProject;
                }

                fileSystemObjectType = PackageHelper.DetectFileSystemType(extension);
            }
            
            var name = Path.GetFileName(originalFilePath);
            if (string.IsNullOrEmpty(name))
            {
                name = originalFilePath;
            }

            RootLocation = new FileSystemObject(FilePath, name, 0, fileSystemObjectType, DateTime.UtcNow, DateTime.UtcNow, false, Enumerable.Empty<FileSystemObject>(), packageLocation);

            // Only project and solution roots record the parameterized path as OriginalSource.
            if (fileSystemObjectType == FileSystemObjectType.SsisProject || fileSystemObjectType == FileSystemObjectType.SsisSolution)
            {
                RootLocation.OriginalSource = originalFilePath;
            }
        }

        /// <summary>
        /// Looks up a test parameter for the asset, keyed by its UniqueId and the property name
        /// taken from the expression, e.g. OriginalItemPath for () =&gt; _asset.OriginalItemPath.
        /// With no asset, no owning suite or no provider, defaultValue is returned unchanged.
        /// </summary>
        private T GetParameterValue<T>(Expression<Func<T>> expression, T defaultValue)
        {
            var parameterProvider = _asset?.EffectiveOwningSuite()?.CreateParameterProvider(_asset.EffectiveOwningTest());
            if (parameterProvider == null)
            {
                return defaultValue;
            }

            return parameterProvider.GetTypedParameter(_asset.UniqueId, expression.GetPropertyName(), defaultValue);
        }

        /// <summary>
        /// Runs on the caller's thread: the tree is emptied and IsBusy is set before loading starts
        /// on a background task. ConnectTask clears IsBusy in its finally block, even when it
        /// returns early or throws.
        /// </summary>
        private void Connect()
        {
            IsBusy = true;
            RootItems.Clear();
            Task.Factory.StartNew(ConnectTask);
        }

        private void ConnectTask()
        {
            try
            {
                // A failed root creation has already queued its own error dialog, so the task just
                // returns, and the finally block still resets IsBusy.
                if (!CreateRootLocation())
                {
                    return;
                }

                // The root path and connection string are saved before the parameter override, so
                // the loaded items can be given back the user's values afterwards.
                var location = RootLocation;
                var fullPath = location.FullPath;
                var originalSource = fullPath;
                var connectionString = location.ConnectionString;
                
                // Override any parameterized properties
                location.FullPath = GetParameterValue(() => _asset.OriginalItemPath, location.FullPath);
                location.ConnectionString = GetParameterValue(() => _asset.ConnectionString, location.ConnectionString);

                // Load
                _sourceProvider.LoadChildren(RootLocation);

                // Restore the paths and compute path transformations for each item
                Func<string, string> processString = x => x;
                // A translation is built only when the parameter changed the root path. The common
                // prefix and then the common suffix are stripped, character by character, leaving
                // fullPath as the original middle and replacedFullPath as the mapped middle.
                // Example: original C:\dev\Etl\a.dtproj and mapped D:\ci\Etl\a.dtproj share no
                // prefix but share the suffix \Etl\a.dtproj, so D:\ci is replaced by C:\dev in
                // each item path.
                if (!string.Equals(RootLocation.FullPath, fullPath, StringComparison.OrdinalIgnoreCase))
                {
                    var mappedRootPath = RootLocation.FullPath;
                    var replacedFullPath = mappedRootPath;

                    while (replacedFullPath.Length > 0 && fullPath.Length > 0)
                    {
                        if (fullPath[0] == replacedFullPath[0])
                        {
                            fullPath = fullPath.Substring(1);
                            replacedFullPath = replacedFullPath.Substring(1);
                            continue;
                        }
                        break;
                    }

                    while (replacedFullPath.Length > 0 && fullPath.Length > 0)
                    {
                        if (fullPath[fullPath.Length - 1] == replacedFullPath[replacedFullPath.Length - 1])
                        {
                            fullPath = fullPath.Substring(0, fullPath.Length - 1);
                            replacedFullPath = replacedFullPath.Substring(0, replacedFullPath.Length - 1);
                            continue;
                        }
                        break;
                    }

                    // The replacement is ordinal and covers every occurrence of the middle, not
                    // just the first, so a short middle such as one character can also alter other
                    // parts of an item path.
                    // When the mapped middle is empty, the whole mapped root path is replaced instead.
                    if (replacedFullPath.Length > 0)
                    {
                        processString = x => x.Replace(replacedFullPath, fullPath);
                    }
                    else if (mappedRootPath.Length > 0)
                    {
                        processString = x => x.Replace(mappedRootPath, originalSource);
                    }
                }

                // Each item produced by Flatten gets its path translated, the connection string
                // from before the override, and the original root path as OriginalSource.
                RootLocation.Flatten(x => x.Children).Each(item =>
                    {
                        item.FullPath = processString(item.FullPath);
                        item.ConnectionString = connectionString;
                        item.OriginalSource = originalSource;
                    });

                // Collection and selection changes are marshalled to the dispatcher because this
                // code runs on a background task.
                Dispatch(() =>
                    {
                        RootItems.Add(RootLocation);

                        // Try to select the child matching the current location
                        if (_asset?.Location != null)
                        {
                            var path = _asset.Location.FullPath;
                            SelectedItem = RootLocation.Flatten(x => x.Children).FirstOrDefault(x => string.Equals(x.FullPath, path, StringComparison.OrdinalIgnoreCase));
                        }

                        // Select the only package item, if there is exactly one
                        else
                        {
                            // Setting SelectedItem starts ProcessSelectedItem, so a single package
                            // found under the root is processed without the user choosing it; zero
                            // or several candidates leave the selection alone.
                            var childItems = RootLocation.Flatten(x => x.Children).Where(IsValidSelection).ToList();
                            if (childItems.Count == 1)
                            {
                                SelectedItem = childItems.First();
                            }
                        }
                    });
            }
            catch (Exception exc)
            {
                Dispatch
                    (() => DialogProvider.ShowException(exc, "Loading items", true, GetType().Assembly));
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Returns false, after queuing an error dialog, when the chosen source lacks what it needs
        /// to build a root.
        /// </summary>
        private bool CreateRootLocation()
        {
            switch (Source)
            {
                case SsisLocationType.Catalog:
                case SsisLocationType.SqlServer:
                    if (!CreateConnectionRootLocation())
                    {
                        return false;
                    }
                    
                    break;
                case SsisLocationType.File:
                    if (string.IsNullOrWhiteSpace(FilePath))
                    {
                        Dispatch(() => DialogProvider.ShowError("File not specified", "Please specify a source file."));
                        return false;
                    }

                    CreateRootFileObject();
                    break;
            }

            return true;
        }

        /// <summary>
        /// Parses the parameterized connection string. It is rejected with a dialog if it cannot be
        /// parsed, has no data source, or uses SQL authentication without a user ID. Example: Data
        /// Source=srv;Integrated Security=true passes, while Data Source=srv;Password=x fails.
        /// </summary>
        private bool CreateConnectionRootLocation()
        {
            SqlConnectionStringBuilder builder = null;
            var isValid = false;
            var connectionString = GetParameterValue(() => ConnectionString, ConnectionString);
            try
            {
                builder = new SqlConnectionStringBuilder(connectionString);
                isValid = !(string.IsNullOrEmpty(builder.DataSource) || (!builder.IntegratedSecurity && string.IsNullOrEmpty(builder.UserID)));
            }
            catch (KeyNotFoundException)
            {
                // invalid catalog key name or locale catid
            }
            catch (FormatException)
            {
                // string did not pass validation
            }
            catch (ArgumentException)
            {
                // empty key name/value
            }

            if (!isValid)
            {
                Dispatch(() => DialogProvider.ShowError("Connection not specified", "Please specify a server connection."));
                return false;
            }

            FileSystemObject location;
            // A package store root uses \ as its path, and a catalog root uses the data source
            // followed by |||SSISDB, e.g. srv|||SSISDB; both keep the parameterized connection
            // string.
            if (Source != SsisLocationType.Catalog)
            {
                location = new FileSystemObject(@"\", builder.RepresentativeName(), 0, FileSystemObjectType.SqlServer, DateTime.MinValue, DateTime.MinValue, true, null, PackageLocation.SqlPackageStore);
                location.ConnectionString = connectionString;
            }
            else
            {
                location = new FileSystemObject(builder.DataSource + "|||SSISDB", builder.RepresentativeName(), 0, FileSystemObjectType.SsisCatalog, DateTime.MinValue, DateTime.MinValue, true, null, PackageLocation.SsisCatalog);
                location.ConnectionString = connectionString;
            }

            RootLocation = location;

            return true;
        }

        /// <summary>
        /// Builds the string from the current fields, adding credentials only when Windows
        /// authentication is off. A blank result leaves the previous ConnectionString in place, and
        /// the command state is refreshed either way.
        /// </summary>
        private void TryBuildConnectionString()
        {
            var connectionString = UseWindowsAuthentication
                ? ConnectionStringHelper.Create(ServerName, InitialCatalog)
                : ConnectionStringHelper.Create(ServerName, InitialCatalog, Username, Password);

             if (!string.IsNullOrWhiteSpace(connectionString))
            {
                ConnectionString = connectionString;
            }

            ConnectCommand.RaiseCanExecuteChanged();
        }

        public FileSystemObject SelectedItem
        {
            get
            {
                return _selectedItem;
            }
            set
            {
                if (_selectedItem == value)
                {
                    return;
                }

                _selectedItem = value;
                // A non-null item is processed on a background task and shows placeholder text
                // until ProcessSelectedItem replaces it; clearing the selection clears the asset's
                // location at once.
                if (_selectedItem != null)
                {
                    IsBusy = true;
                    SelectedItemText = "Processing...";
                    Task.Factory.StartNew(ProcessSelectedItem);
                }
                else
                {
                    SelectedItemText = string.Empty;
                    if (_asset != null)
                    {
                        _asset.Location = null;
                    }
                }

                RaisePropertyChanged(nameof(SelectedItem));
                RaisePropertyChanged(nameof(SelectedItemText));
                // PackagePassword reads from the selected item, so it changes with the selection.
                RaisePropertyChanged(nameof(PackagePassword));
            }
        }

        /// <summary>
        /// Has the provider fill in the selected item's SQL Server version and protection level,
        /// then decides whether the item is a usable package, whether a password is needed, and
        /// whether metadata can be read. The asset and its metadata are updated on this background
        /// task; only the text and PasswordRequired are set through the dispatcher.
        /// </summary>
        private void ProcessSelectedItem()
        {
            try
            {
                var location = _selectedItem;
                var path = location.FullPath;
                var connectionString = location.ConnectionString;
                var originalSource = location.OriginalSource;
                
                // Override any parameterized properties
                location.OriginalSource = GetParameterValue(() => _asset.OriginalItemPath, location.OriginalSource);
                location.FullPath = GetParameterValue(() => _selectedItem.FullPath, location.FullPath);
                location.ConnectionString = GetParameterValue(() => _asset.ConnectionString, location.ConnectionString);

                _sourceProvider.AssignSqlServerVersion(_selectedItem, true);

                // Restore the actual paths, because they may not exist in source (as mapped paths)
                location.ConnectionString = connectionString;
                location.FullPath = path;
                location.OriginalSource = originalSource;

                // Items that fail IsValidSelection, such as containers and .ispac files, leave the
                // text empty and the asset's location null.
                var isValidSelection = IsValidSelection(_selectedItem);

                var selectedItemPath = isValidSelection ? _selectedItem.Name : string.Empty;
                // A password is treated as needed for a version unread due to encryption or for either
                // password-based protection level. Metadata is read only when no password is
                // needed, because reading an encrypted package would fail without one.
                var passwordRequired = _selectedItem.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption ||
                                       _selectedItem.PackageProtectionLevel ==
                                       SsisPackageProtectionLevel.EncryptAllWithPassword ||
                                       _selectedItem.PackageProtectionLevel ==
                                       SsisPackageProtectionLevel.EncryptSensitiveWithPassword;

                if (_asset != null)
                {
                    _asset.Location = isValidSelection ? _selectedItem : null;

                    // Read metadata if we can
                    if (!passwordRequired && isValidSelection)
                    {
                        _asset.ReadPackageMetadata();
                    }
                }

                Dispatch(() =>
                {
                    SelectedItemText = selectedItemPath;
                    RaisePropertyChanged(nameof(SelectedItemText));
                    PasswordRequired = passwordRequired;
                });
            }
            catch (Exception exc)
            {
                Dispatch(() => DialogProvider.ShowException(exc, "loading package data", true, typeof(PackageLocationEditorViewModel).Assembly));
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Accepts only items typed as File whose path does not end in .ispac, ignoring case; for
        /// example, Load.dtsx is accepted and Build.ispac is not.
        /// </summary>
        private static bool IsValidSelection(FileSystemObject fileSystemObject)
        {
            return 
                (fileSystemObject.SsisLocationType == FileSystemObjectType.File || fileSystemObject.SsisLocationType == FileSystemObjectType.File)
                && !fileSystemObject.FullPath.EndsWith(".ispac", StringComparison.OrdinalIgnoreCase);
        }

        public ObservableCollection<FileSystemObject> RootItems { get; }

        /// <summary>
        /// Set on the caller's side before each background task and reset through Dispatch in each
        /// task's finally block.
        /// </summary>
        public bool IsBusy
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
                RaisePropertyChanged(nameof(IsBusy));
            }
        }

        public bool PasswordRequired
        {
            get
            {
                return _passwordRequired;
            }
            set
            {
                if (_passwordRequired == value)
                {
                    return;
                }

                _passwordRequired = value;
                RaisePropertyChanged(nameof(PasswordRequired));
            }
        }

        /// <summary>
        /// PasswordValid and PasswordInvalid are both false until a check runs, and a check result
        /// other than Valid or Invalid leaves both false.
        /// </summary>
        public bool PasswordValid
        {
            get
            {
                return _passwordValid;
            }
            set
            {
                if (_passwordValid == value)
                {
                    return;
                }

                _passwordValid = value;
                RaisePropertyChanged(nameof(PasswordValid));
            }
        }

        public bool PasswordInvalid
        {
            get
            {
                return _passwordInvalid;
            }
            set
            {
                if (_passwordInvalid == value)
                {
                    return;
                }

                _passwordInvalid = value;
                RaisePropertyChanged(nameof(PasswordInvalid));
            }
        }

        public RelayCommand ConnectCommand { get; }

        public string SelectedItemText { get; private set; }

        public RelayCommand<SsisLocationType> ChangeSourceCommand { get; private set; }

        /// <summary>
        /// Read from the provider on each access, not cached here.
        /// </summary>
        public bool IsCatalogAvailable => _sourceProvider.IsCatalogAvailable;

        public string PackagePassword
        {
            get
            {
                return _selectedItem?.Password;
            }
            set
            {
                if (_selectedItem == null)
                {
                    return;
                }

                if (_selectedItem.Password == value)
                {
                    return;
                }

                // The password is stored on the selected item and on the asset's location, which
                // is then assigned back to the asset. Both check flags are reset so an earlier
                // result is not shown for the new password. With no selection the value is
                // dropped, and the getter returns null.
                _selectedItem.Password = value;
                var location = _asset?.Location;
                if (location != null)
                {
                    location.Password = value;
                    _asset.Location = location;
                }

                PasswordValid = false;
                PasswordInvalid = false;

                RaisePropertyChanged(nameof(PackagePassword));
            }
        }

        public RelayCommand CheckPasswordCommand { get; private set; }

        /// <summary>
        /// Does nothing without a selection. Around the provider's check, it overrides and restores
        /// the parameterized values the same way ProcessSelectedItem does, and it reads package
        /// metadata into the asset only when the password is valid.
        /// </summary>
        private void CheckPassword()
        {
            if (_selectedItem == null)
            {
                return;
            }

            IsBusy = true;
            Task.Factory.StartNew(() =>
                {
                    try
                    {
                        var location = _selectedItem;
                        var path = location.FullPath;
                        var connectionString = location.ConnectionString;
                        var originalSource = location.OriginalSource;

                        // Override any parameterized properties
                        location.OriginalSource = GetParameterValue(() => _asset.OriginalItemPath, location.OriginalSource);
                        location.FullPath = GetParameterValue(() => _selectedItem.FullPath, location.FullPath);
                        location.ConnectionString = GetParameterValue(() => _asset.ConnectionString, location.ConnectionString);

                        var state = _sourceProvider.CheckPasswordFor(_selectedItem);

                        // Restore the actual paths, because they may not exist in source (as mapped paths)
                        location.ConnectionString = connectionString;
                        location.FullPath = path;
                        location.OriginalSource = originalSource;

                        if (state == PasswordValidationState.Valid)
                        {
                            _asset?.ReadPackageMetadata();
                        }

                        Dispatch(() =>
                            {
                                PasswordValid = state == PasswordValidationState.Valid;
                                PasswordInvalid = state == PasswordValidationState.Invalid;
                                // SelectedItem is raised without being assigned, so listeners
                                // refresh without ProcessSelectedItem starting again.
                                RaisePropertyChanged(nameof(SelectedItem));
                            });
                    }
                    catch (Exception exc)
                    {
                        Dispatch(() => DialogProvider.ShowException(exc, "validating package password", true, typeof(PackageLocationEditorViewModel).Assembly));
                    }
                    finally
                    {
                        Dispatch(() => IsBusy = false);
                    }
                });
        }

        /// <summary>
        /// Loads an asset into the editor. Source and path are written to fields directly, so the
        /// setters do not copy them back into the asset or recompute IsExternalToProjectScope; only
        /// the connection properties go through setters. A null asset empties the tree, path and
        /// connection string, and leaves the server fields as they were.
        /// </summary>
        public void SetAsset(PackageReferenceAsset asset)
        {
            _asset = asset;
            RootItems.Clear();
            // ConnectionString is emptied first, so a non-blank string rebuilt from the asset's
            // fields differs from it and passes through the setter into the asset.
            _connectionString = _filePath = string.Empty;

            if (_asset != null)
            {
                _source = _asset.Source;
                _filePath = _asset.OriginalItemPath;
                SetConnectionStringProperties(_asset.ConnectionString);

                RaisePropertyChanged(nameof(Source));
                RaisePropertyChanged(nameof(FilePath));
                RaisePropertyChanged(nameof(ConnectionString));

                var location = _asset.Location;
                if (location != null)
                {
                    // Shows the stored location's name without selecting it in the tree.
                    SelectedItemText = location.Name;
                }

                TryBuildConnectionString();
            }
        }

        /// <summary>
        /// Resets to Windows authentication, an empty server and empty credentials, plus the
        /// default catalog for the current source. Fields are written directly, so ConnectionString
        /// is not rebuilt here.
        /// </summary>
        private void SetDefaultConnectionValues(bool raiseProperyChanged)
        {
            _serverName = string.Empty;
            SetDefaultInitialCatalogValue(raiseProperyChanged);
            _useWindowsAuthentication = true;
            _username = string.Empty;
            _password = string.Empty;

            if (!raiseProperyChanged)
            {
                return;
            }

            RaisePropertyChanged(nameof(ServerName));
            RaisePropertyChanged(nameof(InitialCatalog));
            RaisePropertyChanged(nameof(UseWindowsAuthentication));
            RaisePropertyChanged(nameof(Username));
            RaisePropertyChanged(nameof(Password));
        }

        /// <summary>
        /// Uses msdb for the package store, ssisdb for the catalog, and empty for any other source;
        /// a typed catalog other than those two is kept. Example: with a File source and catalog
        /// ssisdb, the catalog becomes empty.
        /// </summary>
        private void SetDefaultInitialCatalogValue(bool raisePropertyChanged)
        {
            var defaultCatalogName = string.Empty;
            switch (Source)
            {
                case SsisLocationType.SqlServer:
                    defaultCatalogName = Msdb;
                    break;
                case SsisLocationType.Catalog:
                    defaultCatalogName = Ssisdb;
                    break;
            }

            if (!string.IsNullOrWhiteSpace(InitialCatalog) &&
                !KnownInitialCatalogValues.Any(x => x.Equals(InitialCatalog, StringComparison.OrdinalIgnoreCase)))
            {
                return;
            }

            _initialCatalog = defaultCatalogName;
            if (!raisePropertyChanged)
            {
                return;
            }

            RaisePropertyChanged(nameof(InitialCatalog));
        }

        /// <summary>
        /// Splits a stored connection string into the editable fields, and a blank input resets
        /// them to defaults. Each setter rebuilds ConnectionString, so the final string comes from
        /// the parsed values rather than the input text.
        /// </summary>
        public void SetConnectionStringProperties(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
            {
                SetDefaultConnectionValues(true);
            }
            else
            {
                var helper = new ConnectionStringHelper(connectionString);

                ServerName = helper.Server;

                // When the parsed string names no catalog, the source's default is used if the
                // current catalog is blank or one of the known defaults.
                if (string.IsNullOrWhiteSpace(helper.InitialCatalog))
                {
                    SetDefaultInitialCatalogValue(false);
                }
                else
                {
                    InitialCatalog = helper.InitialCatalog;
                }

                UseWindowsAuthentication = helper.IntegratedSecurity;
                Username = helper.UserName;
                Password = helper.Password;
            }

            TryBuildConnectionString();
        }
    }
}
