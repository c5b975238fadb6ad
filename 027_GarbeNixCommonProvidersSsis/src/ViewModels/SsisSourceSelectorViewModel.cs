/*
 * Drives a two-phase picker for SSIS package sources. The user picks a file, folder, SQL Server
 * instance, package store or catalog, and the choice becomes a root FileSystemObject held in
 * SelectedLocation. File and folder setters build SelectedLocation right away, while server
 * locations are built from ConnectionString by CreateSelectedLocation when validation starts.
 * Validate dispatches on Phase: the first pass loads packages and, if any need a password, fills
 * PackagesRequiringPasswords and switches Phase so the next pass checks passwords. Provider work
 * runs on worker tasks whose continuations return to the caller's synchronization context, and
 * every path ends in ValidationComplete.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Providers.Ssis.Properties;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Enums;

using Strings = GarbeNix.Common.Providers.Ssis.Properties.Strings;

namespace GarbeNix.Common.Providers.Ssis.ViewModels
{
    public class SsisSourceSelectorViewModel : ViewModelBase
    {
        /// <summary>
        /// Does the loading, password checking and catalog listing, and supplies the allowed
        /// versions, the package restriction list and the filter action.
        /// </summary>
        readonly ISsisSourceProvider _sourceProvider;
        readonly IDialogProvider _dialogProvider;
        readonly IDispatcher _dispatcher;
        /// <summary>
        /// Called on the worker thread with the selected location and the provider, just before the
        /// location's children are loaded.
        /// </summary>
        readonly Action<FileSystemObject, ISsisSourceProvider>
            _applyValidationConstraint;

        readonly IPackageHelper _packageHelper;
        SsisLocationType _selectedType;

        string _filePath;
        string _folderPath;
        string _connectionString;
        bool _isConnectionStringLocation;
        bool _isSqlServerSecurityAllowed;
        bool _dialogButtonsAvailable;
        bool _sourceRequiresChildItem;
        string _sourceChildItemName;
        string _selectedSourceChildItem;
        /// <summary>
        /// Given to the view to list child items of the chosen source: for Catalog it is the
        /// provider's LoadCatalogItems, otherwise a function returning an empty sequence.
        /// </summary>
        Func<string, IEnumerable<string>> _sourceChildItemsLoader;

        /// <summary>
        /// SelectingSource sends Validate to ValidateSelection; any other phase sends it to
        /// ValidatePasswords.
        /// </summary>
        SsisSelectorPhase _phase;
        /// <summary>
        /// Callback supplied by the public Validate overload; it is null when validation was
        /// started by ValidateCommand.
        /// </summary>
        Action<bool> _validationCompletionAction;
        /// <summary>
        /// Reset to false by the setters that change the source (type, file path, folder path,
        /// connection string and catalog), so an earlier success does not outlive an edit.
        /// </summary>
        bool _fullyValid;
        bool _isValidating;

        [SuppressMessage("Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed")]
        public SsisSourceSelectorViewModel(
            ISsisSourceProvider sourceProvider,
            IDialogProvider dialogProvider,
            IDispatcher dispatcher,
            bool filteringAllowed,
            bool dialogButtonsAvailable,
            Action<FileSystemObject, ISsisSourceProvider>
                applyValidationConstraint,
            IPackageHelper packageHelper)
        {
            // All five dependencies are required; the two bool flags are used as given.
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }

            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            if (applyValidationConstraint == null)
            {
                throw new ArgumentNullException("applyValidationConstraint");
            }

            if (packageHelper == null)
            {
                throw new ArgumentNullException("packageHelper");
            }

            _sourceProvider = sourceProvider;
            _dialogProvider = dialogProvider;
            _dispatcher = dispatcher;
            _applyValidationConstraint = applyValidationConstraint;
            _packageHelper = packageHelper;

            // Snapshot of the provider's allowed versions, held in an observable collection for
            // binding.
            AvailableVersions =
                new ObservableCollection<SqlServerVersion>(
                    sourceProvider.AllowedVersions);
            PackagesRequiringPasswords =
                new ObservableCollection<FileSystemObject>();
            SsisCatalogAvailable = _sourceProvider.IsCatalogAvailable;

            // The command parameter becomes the new type, so it runs the SelectedType setter with
            // all of its resets.
            ChangeSelectedTypeCommand =
                new RelayCommand<SsisLocationType>(
                    x => SelectedType = x);
            SelectFileCommand = new RelayCommand(SelectFile);
            SelectFolderCommand = new RelayCommand(SelectFolder);
            EditFilterCommand = new RelayCommand(EditFilter);
            // Disabled while IsValidating is true, so a second run cannot start until the
            // continuation clears the flag.
            ValidateCommand =
                new RelayCommand(
                    ValidateFromView,
                    () => !IsValidating);
            UseSamePasswordCommand = new RelayCommand(UseSamePassword);

            // Filtering needs both the caller's permission and a filter action from the provider.
            FilteringAvailable = filteringAllowed &&
                sourceProvider.EditFilter != null;

            DialogButtonsAvailable = dialogButtonsAvailable;
        }

        /// <summary>
        /// Copies the first package's password, even an empty or null one, onto every package in
        /// the list. For entries holding "a", "" and "b", all three end up with "a". An empty list
        /// is left alone.
        /// </summary>
        internal void UseSamePassword()
        {
            if (PackagesRequiringPasswords.Count < 1)
            {
                return;
            }

            string passwordForAll = PackagesRequiringPasswords[0].Password;
            PackagesRequiringPasswords.Each(x => x.Password = passwordForAll);
        }

        /// <summary>
        /// Stores the callback and then runs the same phase-dependent step as the command. The
        /// callback also receives false when the selection phase ends by asking for passwords.
        /// </summary>
        public void Validate(Action<bool> onComplete)
        {
            _validationCompletionAction = onComplete;
            Validate();
        }

        /// <summary>
        /// Clears any callback left by an earlier Validate(Action) call so it is not invoked for a
        /// run started from the view.
        /// </summary>
        void ValidateFromView()
        {
            _validationCompletionAction = null;
            Validate();
        }

        void Validate()
        {
            if (Phase == SsisSelectorPhase.SelectingSource)
            {
                ValidateSelection();
            }
            else
            {
                ValidatePasswords();
            }
        }

        /// <summary>
        /// Second phase. The checks run on a worker task, and CheckIfAllPasswordsValid runs
        /// afterwards on the synchronization context current at this call. This must therefore be
        /// called from a thread that has one, normally the UI thread.
        /// </summary>
        internal void ValidatePasswords()
        {
            IsValidating = true;

            Task.Factory.StartNew(LoadPackagesAndCheckPasswords)
                .ContinueWith(
                    CheckIfAllPasswordsValid,
                    TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Runs on the worker task. Only packages that are not yet Valid and have a password filled
        /// in are sent to the provider, so confirmed packages and blank entries are skipped.
        /// </summary>
        void LoadPackagesAndCheckPasswords()
        {
            IEnumerable<FileSystemObject> requiringPasswords = SelectedLocation
                .DescendantsRequiringPasswords
                .Where(
                    x => x.PasswordValidationState != PasswordValidationState.Valid
                        && !string.IsNullOrEmpty(x.Password));

            foreach (FileSystemObject fileSystemObjectLocal in requiringPasswords)
            {
                try
                {
                    var state =
                        _sourceProvider.CheckPasswordFor(
                            fileSystemObjectLocal);

                    // This code is on the worker thread, so the new state is written through the
                    // dispatcher rather than directly.
                    _dispatcher.Invoke(
                        () => fileSystemObjectLocal.PasswordValidationState =
                            state);
                }
                catch (Exception error)
                {
                    // The first failing package ends the loop, and later packages stay unchecked.
                    // The error is rewrapped with that package's path and faults the task, which
                    // CheckIfAllPasswordsValid then reports.
                    throw new InvalidDataException(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Strings.SsisSourceSelectorViewModel_While_checking_package___0_____1_,
                            fileSystemObjectLocal.FullPath,
                            error.Message),
                        error);
                }
            }
        }

        /// <summary>
        /// Continuation of the password check, running on the captured context. For a faulted task,
        /// the inner exception messages are joined with newlines into one error dialog; the list is
        /// not empty when Exception is set. Validation then fails.
        /// </summary>
        void CheckIfAllPasswordsValid(Task checkTask)
        {
            IsValidating = false;

            if (checkTask.Exception != null)
            {
                _dialogProvider.ShowError(
                    Strings.SsisSourceSelectorViewModel_Validation_failed,
                    checkTask.Exception.InnerExceptions.Select(
                        x => x.Message).Aggregate(
                            (x, y) => x + Environment.NewLine + y));

                ValidationComplete(false);
                return;
            }

            // A package passes if it is Valid or has no password. Example: one Valid, one with an
            // empty password and one Invalid gives false; without the Invalid one it gives true.
            bool allPasswordsValid =
                SelectedLocation.DescendantsRequiringPasswords.All(
                    x => string.IsNullOrEmpty(x.Password) ||
                        x.PasswordValidationState ==
                            PasswordValidationState.Valid);

            ValidationComplete(allPasswordsValid);
        }

        /// <summary>
        /// First phase. If no location can be built, validation fails at once and no worker task is
        /// started.
        /// </summary>
        void ValidateSelection()
        {
            if (!CreateSelectedLocation())
            {
                ValidationComplete(false);
                return;
            }

            IsValidating = true;

            Task.Factory.StartNew(
                () =>
                {
                    // The constraint runs first. The provider then fills the location's
                    // descendants with the version and protection level that CheckForPasswords
                    // reads.
                    _applyValidationConstraint(SelectedLocation, _sourceProvider);

                    _sourceProvider.LoadChildrenWithVersionAndProtectionLevel(
                        SelectedLocation);
                })
                .ContinueWith(
                    CheckForPasswords,
                    TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Continuation of loading, on the captured context. A fault is shown as one dialog and
        /// fails validation. Packages with a bad version bring up a yes/no warning that names the
        /// first of them, and answering no fails validation.
        /// </summary>
        void CheckForPasswords(Task loadTask)
        {
            IsValidating = false;

            if (loadTask.Exception != null)
            {
                _dialogProvider.ShowError(
                    Strings.SsisSourceSelectorViewModel_Validation_failed,
                    loadTask.Exception.InnerExceptions.Select(
                        x => x.Message).Aggregate(
                            (x, y) => x + Environment.NewLine + y));

                ValidationComplete(false);
                return;
            }

            // Built into a list once, because it is scanned up to three times below.
            IList<FileSystemObject> allPackages =
                SelectedLocation.GetAllDescendants().ToList();

            if (allPackages.Any(PackageFailsValidation))
            {
                string firstInvalidPackage =
                    allPackages.First(PackageFailsValidation).FullPath;

                if (!_dialogProvider.ShowYesNo(
                    DialogType.Warning,
                    Strings.SsisSourceSelectorViewModel_Validation_failed,
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.SsisSourceSelectorViewModel_PackagesInvalid___0,
                        firstInvalidPackage)))
                {
                    ValidationComplete(false);
                    return;
                }
            }

            // With an empty restriction list from the provider, every package is considered;
            // otherwise only packages whose FullPath is in the list.
            Func<FileSystemObject, bool> condition = x => true;
            if (_sourceProvider.PackagesToCheckProtectionLevel.Count > 0)
            {
                condition = x => _sourceProvider.PackagesToCheckProtectionLevel.Contains(x.FullPath);
            }

            // Each package that passes the restriction and RequiresPassword is added to the
            // location's own list of packages needing passwords.
            allPackages.Where(condition)
                .Where(RequiresPassword)
                .Each(
                    x => SelectedLocation.DescendantsRequiringPasswords.Add(x));

            // Any package needing a password moves the picker to the password phase and reports
            // false, so the caller has to validate again once passwords are entered.
            if (SelectedLocation.DescendantsRequiringPasswords.Count > 0)
            {
                SelectedLocation.DescendantsRequiringPasswords.Each(
                    PackagesRequiringPasswords.Add);

                Phase = SsisSelectorPhase.EnteringPasswords;
                ValidationComplete(false);
                return;
            }

            ValidationComplete(true);
        }

        /// <summary>
        /// A package outside a non-empty restriction list never fails here. Otherwise, a File that
        /// the provider base recognises as a package or executable template fails when its version
        /// is Unknown or not in AllowedVersions. A folder never fails.
        /// </summary>
        bool PackageFailsValidation(FileSystemObject x)
        {
            if (_sourceProvider.PackagesToCheckProtectionLevel.Count > 0 &&
                !_sourceProvider.PackagesToCheckProtectionLevel.Contains(
                    x.FullPath))
            {
                return false;
            }

            bool isPackageOrTemplateType =
                (x.SsisLocationType == FileSystemObjectType.File ||
                    x.SsisLocationType == FileSystemObjectType.File)
                    && SsisSourceProviderBase.IsPackageOrExecutableTemplate(x);

            bool versionIsNotValid = isPackageOrTemplateType &&
                !IsAllowedVersion(x);

            bool versioniIsZero =
                x.SqlServerVersion == SqlServerVersion.Unknown;

            return isPackageOrTemplateType &&
            (versionIsNotValid || versioniIsZero);
        }

        /// <summary>
        /// UnknownDueToPasswordEncryption counts as allowed, so such packages pass this check and
        /// are left to the password phase when RequiresPassword selects them.
        /// </summary>
        bool IsAllowedVersion(FileSystemObject x)
        {
            return _sourceProvider.AllowedVersions.Contains(x.SqlServerVersion)
                || x.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption;
        }

        /// <summary>
        /// Single exit for every validation outcome: it sets FullyValid and hands the result to the
        /// stored callback, which is null for runs started by the command.
        /// </summary>
        void ValidationComplete(bool success)
        {
            FullyValid = success;
            _validationCompletionAction.Raise(success);
        }

        bool CreateSelectedLocation()
        {
            return CreateSelectedLocation(false);
        }

        /// <summary>
        /// Returns true at once when a location already exists, as after a file or folder was
        /// chosen. Otherwise only the three server types can build one. Each failure shows an error
        /// dialog unless suppressDialogs is set, and returns false.
        /// </summary>
        public bool CreateSelectedLocation(bool suppressDialogs)
        {
            if (SelectedLocation == null)
            {
                SqlConnectionStringBuilder connectionStringBuilder = null;

                switch (SelectedType)
                {
                    case SsisLocationType.SqlServer:
                    case SsisLocationType.PackageStore:
                    case SsisLocationType.Catalog:
                        var connectionSpecified = false;

                        // Builder errors are caught and leave connectionSpecified false, so a bad
                        // string gives the connection dialog rather than an exception. Example:
                        // "Data Source=srv;Integrated Security=true" passes, while "Data
                        // Source=srv" alone fails for lack of both integrated security and a user
                        // ID.
                        try
                        {
                            connectionStringBuilder =
                                new SqlConnectionStringBuilder(ConnectionString);

                            connectionSpecified =
                                !string.IsNullOrEmpty(
                                    connectionStringBuilder.DataSource)
                                && 
                                    (connectionStringBuilder.IntegratedSecurity ||
                                        !string.IsNullOrEmpty(connectionStringBuilder.UserID));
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

                        if (!connectionSpecified)
                        {
                            if (!suppressDialogs)
                            {
                                _dialogProvider.ShowError(
                                    Strings.SsisSourceSelectorViewModel_Connection_not_specified,
                                    Strings.SsisSourceSelectorViewModel_Please_specify_a_server_connection_);
                            }

                            return false;
                        }

                        break;

                    // Any other type, such as File or Directory with no location built, cannot be
                    // created here.
                    default:
                        if (!suppressDialogs)
                        {
                            _dialogProvider.ShowError(
                                Strings.SsisSourceSelectorViewModel_No_item_specified,
                                Strings.SsisSourceSelectorViewModel_Please_choose_a_location_);
                        }

                        return false;
                }

                switch (SelectedType)
                {
                    case SsisLocationType.SqlServer:
                        // SQL Server and the package store both get root path "\" and the
                        // connection's representative name; they differ only in their
                        // PackageLocation.
                        SelectedLocation = new FileSystemObject(
                            "\\",
                            SqlConnectionStringBuilderExtensions.RepresentativeName(
                                connectionStringBuilder),
                            0L,
                            FileSystemObjectType.SqlServerInstance,
                            DateTime.MinValue,
                            DateTime.MinValue,
                            true,
                            null,
                            PackageLocation.SqlServer)
                            {
                                ConnectionString = ConnectionString
                            };

                        break;

                    case SsisLocationType.PackageStore:
                        SelectedLocation = new FileSystemObject(
                            "\\",
                            SqlConnectionStringBuilderExtensions.RepresentativeName(
                                connectionStringBuilder),
                            0L,
                            FileSystemObjectType.SqlServerInstance,
                            DateTime.MinValue,
                            DateTime.MinValue,
                            true,
                            null,
                            PackageLocation.SsisServer)
                        {
                            ConnectionString = ConnectionString
                        };

                        break;

                    case SsisLocationType.Catalog:
                        // A catalog also needs a chosen catalog name.
                        if (string.IsNullOrEmpty(SelectedSourceChildItem))
                        {
                            if (!suppressDialogs)
                            {
                                _dialogProvider.ShowError(
                                    Strings.SsisSourceSelectorViewModel_No_catalog_selected,
                                    Strings.SsisSourceSelectorViewModel_Please_select_a_catalog_);
                            }

                            return false;
                        }

                        // The path joins the data source and the catalog name with "|||", so "srv"
                        // and "Cat1" give "srv|||Cat1". SetSelectedLocation gets the catalog name
                        // back through SsisCatalogPackageLocationWrapper.
                        SelectedLocation = new FileSystemObject(
                            connectionStringBuilder.DataSource + "|||" +
                            SelectedSourceChildItem,
                            SqlConnectionStringBuilderExtensions.RepresentativeName(
                                connectionStringBuilder),
                            0L,
                            FileSystemObjectType.SsisCatalog,
                            DateTime.MinValue,
                            DateTime.MinValue,
                            true,
                            null,
                            PackageLocation.SsisCatalog)
                        {
                            ConnectionString = ConnectionString
                        };

                        break;
                }

                if (SelectedLocation == null)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// EncryptAllWithPassword always needs a password. EncryptSensitiveWithPassword needs one
        /// only when the provider demands sensitive passwords or the package is stored in SQL
        /// Server or the package store.
        /// </summary>
        bool RequiresPassword(FileSystemObject x)
        {
            return x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword
                || (x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword
                    && (_sourceProvider.RequiresEncryptSensitivePasswords
                        || x.Location == PackageLocation.SqlServer
                        || x.Location == PackageLocation.SsisServer));
        }

        /// <summary>
        /// FilteringAvailable is false when this provider action is null.
        /// </summary>
        void EditFilter()
        {
            _sourceProvider.EditFilter.Raise();
        }

        /// <summary>
        /// The chosen folder goes through FolderPath, whose setter rebuilds SelectedLocation; a
        /// cancelled dialog changes nothing.
        /// </summary>
        void SelectFolder()
        {
            string path;
            if (_dialogProvider.GetFolder(
                out path,
                Strings.SsisSourceSelectorViewModel_Select_SSIS_Folder,
                string.Empty))
            {
                FolderPath = path;
            }
        }

        /// <summary>
        /// The chosen file goes through FilePath, whose setter rebuilds SelectedLocation; a
        /// cancelled dialog changes nothing.
        /// </summary>
        void SelectFile()
        {
            string path;
            if (_dialogProvider.GetOpenFileName(
                out path,
                "*.dtsx",
                Strings.SsisSourceSelectorViewModel_AllItemsFilter,
                Strings.SsisSourceSelectorViewModel_Select_SSIS_File,
                string.Empty))
            {
                FilePath = path;
            }
        }

        /// <summary>
        /// Example: "C:\p\proj.ispac" gets location CompiledProject and the type
        /// DetectFileSystemType returns for ".ispac". A path with no extension stays a File in the
        /// file system.
        /// </summary>
        void CreateRootFileObject()
        {
            var extension = Path.GetExtension(FilePath);
            var fileSystemType = FileSystemObjectType.File;
            var locationType = PackageLocation.FileSystem;

            if (!string.IsNullOrEmpty(extension))
            {
                if (string.Equals(
                    extension,
                    ".ispac",
                    StringComparison.OrdinalIgnoreCase))
                {
                    locationType = PackageLocation.CompiledProject;
                }

                fileSystemType = _packageHelper.DetectFileSystemType(extension);
            }

            CreateRootFileSystemObject(
                FilePath,
                fileSystemType,
                locationType);
        }

        /// <summary>
        /// Example: "C:\" has no file name, so the whole path becomes the display name.
        /// </summary>
        void CreateRootFileSystemObject(
            string path,
            FileSystemObjectType type,
            PackageLocation locationType)
        {
            string name = Path.GetFileName(path);

            if (string.IsNullOrEmpty(name))
            {
                name = path;
            }

            SelectedLocation = new FileSystemObject(
                path,
                name,
                0L,
                type,
                DateTime.UtcNow,
                DateTime.UtcNow,
                false,
                Enumerable.Empty<FileSystemObject>(),
                locationType);
        }

        public RelayCommand<SsisLocationType> ChangeSelectedTypeCommand
        {
            get; private set;
        }

        public RelayCommand SelectFileCommand { get; private set; }

        public RelayCommand SelectFolderCommand { get; private set; }

        public RelayCommand EditFilterCommand { get; private set; }

        public RelayCommand ValidateCommand { get; }

        public RelayCommand UseSamePasswordCommand { get; private set; }

        /// <summary>
        /// Switching type discards the location, connection string and validity. It then sets the
        /// view flags: a connection string for server types, SQL security for all but Catalog, and
        /// a catalog child picker only for Catalog. File and folder paths are kept, so going back
        /// to File or Directory rebuilds the root from them.
        /// </summary>
        public SsisLocationType SelectedType
        {
            get { return _selectedType; }
            set
            {
                if (_selectedType == value)
                {
                    return;
                }

                _selectedType = value;

                SelectedLocation = null;
                // The ConnectionString setter stores this as an empty string.
                ConnectionString = null;
                FullyValid = false;

                IsConnectionStringLocation =
                    _selectedType != SsisLocationType.File
                    && _selectedType != SsisLocationType.Directory;

                IsSqlServerSecurityAllowed =
                    _selectedType != SsisLocationType.Catalog;

                SourceRequiresChildItem =
                    _selectedType == SsisLocationType.Catalog;

                SourceChildItemName = _selectedType == SsisLocationType.Catalog
                    ? Strings.SsisSourceSelectorViewModel_Catalog
                    : null;

                SourceChildItemsLoader = _selectedType == SsisLocationType.Catalog
                    ? new Func<string, IEnumerable<string>>(_sourceProvider.LoadCatalogItems)
                    : _ => Enumerable.Empty<string>();

                if (_selectedType == SsisLocationType.File && !string.IsNullOrEmpty(FilePath))
                {
                    CreateRootFileObject();
                }

                if (_selectedType == SsisLocationType.Directory
                    && !string.IsNullOrEmpty(FolderPath))
                {
                    CreateRootFileSystemObject(
                        _folderPath,
                        FileSystemObjectType.Folder,
                        PackageLocation.FileSystem);
                }

                RaisePropertyChanged("SelectedType");
            }
        }

        /// <summary>
        /// The root object is rebuilt even when SelectedType is not File, so whichever path was set
        /// last defines SelectedLocation.
        /// </summary>
        public string FilePath
        {
            get { return _filePath; }
            set
            {
                if (_filePath == value)
                {
                    return;
                }

                FullyValid = false;
                _filePath = value;
                CreateRootFileObject();

                RaisePropertyChanged("FilePath");
            }
        }

        /// <summary>
        /// Like FilePath, this replaces SelectedLocation whatever the selected type, here with a
        /// folder root in the file system.
        /// </summary>
        public string FolderPath
        {
            get { return _folderPath; }
            set
            {
                if (_folderPath == value)
                {
                    return;
                }

                FullyValid = false;
                _folderPath = value;
                CreateRootFileSystemObject(
                    _folderPath,
                    FileSystemObjectType.Folder,
                    PackageLocation.FileSystem);

                RaisePropertyChanged("FolderPath");
            }
        }

        /// <summary>
        /// Null is stored as an empty string, so the getter returns null only before the first
        /// assignment. A change resets FullyValid but keeps any existing SelectedLocation.
        /// </summary>
        public string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                var newValue = value ?? string.Empty;
                if (_connectionString == newValue)
                {
                    return;
                }

                FullyValid = false;
                _connectionString = newValue;
                RaisePropertyChanged("ConnectionString");
            }
        }

        public bool IsConnectionStringLocation
        {
            get { return _isConnectionStringLocation; }
            set
            {
                if (_isConnectionStringLocation == value)
                {
                    return;
                }

                _isConnectionStringLocation = value;
                RaisePropertyChanged("IsConnectionStringLocation");
            }
        }

        public bool IsSqlServerSecurityAllowed
        {
            get
            {
                return _isSqlServerSecurityAllowed;
            }

            set
            {
                if (_isSqlServerSecurityAllowed == value)
                {
                    return;
                }

                _isSqlServerSecurityAllowed = value;
                RaisePropertyChanged("IsSqlServerSecurityAllowed");
            }
        }

        public bool SsisCatalogAvailable { get; private set; }

        public bool FilteringAvailable { get; private set; }

        public bool DialogButtonsAvailable
        {
            get { return _dialogButtonsAvailable; }
            set
            {
                if(_dialogButtonsAvailable == value)
                {
                    return;
                }

                _dialogButtonsAvailable = value;
                RaisePropertyChanged("DialogButtonsAvailable");
            }
        }

        /// <summary>
        /// Set by the path setters, CreateSelectedLocation and SetSelectedLocation, and cleared
        /// whenever SelectedType changes.
        /// </summary>
        public FileSystemObject SelectedLocation { get; private set; }

        public bool SourceRequiresChildItem
        {
            get { return _sourceRequiresChildItem; }
            set
            {
                if (_sourceRequiresChildItem == value)
                {
                    return;
                }

                _sourceRequiresChildItem = value;
                RaisePropertyChanged("SourceRequiresChildItem");
            }
        }

        public string SourceChildItemName
        {
            get { return _sourceChildItemName; }
            set
            {
                if (_sourceChildItemName == value)
                {
                    return;
                }

                _sourceChildItemName = value;
                RaisePropertyChanged("SourceChildItemName");
            }
        }

        /// <summary>
        /// A change resets FullyValid but keeps an existing SelectedLocation, and
        /// CreateSelectedLocation does not rebuild a location that already exists.
        /// </summary>
        public string SelectedSourceChildItem
        {
            get { return _selectedSourceChildItem; }
            set
            {
                if (_selectedSourceChildItem == value)
                {
                    return;
                }

                FullyValid = false;
                _selectedSourceChildItem = value;
                RaisePropertyChanged("SelectedSourceChildItem");
            }
        }

        public Func<string, IEnumerable<string>> SourceChildItemsLoader
        {
            get { return _sourceChildItemsLoader; }
            set
            {
                if (_sourceChildItemsLoader == value)
                {
                    return;
                }

                _sourceChildItemsLoader = value;
                RaisePropertyChanged("SourceChildItemsLoader");
            }
        }

        public ObservableCollection<SqlServerVersion> AvailableVersions
        {
            get;
            private set;
        }

        /// <summary>
        /// Filled by CheckForPasswords so the view can collect passwords; UseSamePassword copies
        /// values within it.
        /// </summary>
        public ObservableCollection<FileSystemObject>
            PackagesRequiringPasswords
        {
            get;
        }

        /// <summary>
        /// Decides which step Validate runs; CheckForPasswords moves it to EnteringPasswords.
        /// </summary>
        public SsisSelectorPhase Phase
        {
            get { return _phase; }
            set
            {
                if (_phase == value)
                {
                    return;
                }

                _phase = value;
                RaisePropertyChanged("Phase");
            }
        }

        public bool FullyValid
        {
            get
            {
                return _fullyValid;
            }

            set
            {
                if (_fullyValid == value)
                {
                    return;
                }

                _fullyValid = value;
                RaisePropertyChanged("FullyValid");
            }
        }

        /// <summary>
        /// Assigning SelectedType below clears SelectedLocation again when the type actually
        /// changes. The file and folder cases rebuild it from the path, while the server cases
        /// leave it null so CreateSelectedLocation rebuilds it from ConnectionString at validation.
        /// A null value selects File.
        /// </summary>
        public void SetSelectedLocation(FileSystemObject value)
        {
            SelectedLocation = value;
            if (value == null)
            {
                SelectedType = SsisLocationType.File;
                return;
            }

            switch (value.Location)
            {
                case PackageLocation.FileSystem:
                case PackageLocation.File:
                case PackageLocation.CompiledProject:
                    switch (value.SsisLocationType)
                    {
                        case FileSystemObjectType.File:
                            SelectedType = SsisLocationType.File;
                            FilePath = value.FullPath;
                            break;
                        case FileSystemObjectType.Folder:
                        case FileSystemObjectType.Directory:
                            SelectedType = SsisLocationType.Directory;
                            FolderPath = value.FullPath;
                            break;
                    }

                    break;
                // Server sources keep only the connection string here; the location object is
                // recreated later.
                case PackageLocation.SqlServer:
                    SelectedType = SsisLocationType.SqlServer;
                    ConnectionString = value.ConnectionString;
                    break;
                case PackageLocation.SsisServer:
                    SelectedType = SsisLocationType.PackageStore;
                    ConnectionString = value.ConnectionString;
                    break;
                // The catalog name is recovered from the location through the wrapper so the
                // catalog picker shows it.
                case PackageLocation.SsisCatalog:
                    SelectedType = SsisLocationType.Catalog;
                    ConnectionString = value.ConnectionString;
                    SelectedSourceChildItem =
                        SsisCatalogPackageLocationWrapper.Create(value)
                            .CatalogName;
                    break;
                // Other locations keep the assigned object without changing the type.
                default:
                    return;
            }
        }

        /// <summary>
        /// Raising CanExecuteChanged lets the view enable or disable ValidateCommand as a worker
        /// task starts and finishes.
        /// </summary>
        public bool IsValidating
        {
            get { return _isValidating; }

            set
            {
                if (_isValidating == value)
                {
                    return;
                }

                _isValidating = value;
                ValidateCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged("IsValidating");
            }
        }
    }
}
