/*
 * Lets a view pick an SSIS package source (file, folder, SQL Server, package store or catalog) and
 * validates that choice in two phases. The input setters build or clear SelectedLocation and reset
 * FullyValid. In the first phase, Validate builds the location from the connection string if
 * needed, then loads its children on a background task. A continuation on the caller's
 * synchronization context checks versions and protection levels, and switches Phase to
 * EnteringPasswords when packages need passwords. A later Validate checks the entered passwords in
 * the background, and each outcome ends in ValidationComplete, which sets FullyValid and calls any
 * stored callback.
 */
using System.IO;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.UI.Sql.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Threading.Tasks;
    using Dialog;
    using global::GarbeNix.UI.Dialog;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using Helper;
    using Enums;
    using Common.Helper;
    using Common.Sql;
    using Common.Sql.Interface;
    using global::GarbeNix.Common.Enums;
    using Msg = Properties.Strings;

    internal class SsisSourceSelectorViewModel : ViewModelBase
    {
        private readonly ISsisSourceProvider _sourceProvider;
        private readonly IDialogProvider _dialogProvider;
        private readonly IDispatcher _dispatcher;
        /// <summary>
        /// Called on the background validation task with the freshly built location and the
        /// provider, before the children are loaded.
        /// </summary>
        private readonly Action<FileSystemObject, ISsisSourceProvider> _applyValidationConstraint;
        private SsisLocationType _selectedType;
        private string _filePath;
        private string _folderPath;
        private string _connectionString;
        private bool _isConnectionStringLocation;
        private bool _isSqlServerSecurityAllowed;
        private bool _dialogButtonsAvailable;
        private bool _sourceRequiresChildItem;
        private string _sourceChildItemName;
        private string _selectedSourceChildItem;
        /// <summary>
        /// Returns the names offered for the child item. It is the provider's catalog loader for
        /// Catalog and an always-empty loader for the other types.
        /// </summary>
        private Func<string, IEnumerable<string>> _sourceChildItemsLoader;
        private SsisSelectorPhase _phase;
        /// <summary>
        /// Callback given to the public Validate overload. It is cleared for view-triggered runs so
        /// only the caller that asked receives the result.
        /// </summary>
        private Action<bool> _validationCompletionAction;
        private bool _fullyValid;
        /// <summary>
        /// True while a background load or password check runs; ValidateCommand is disabled for
        /// that time.
        /// </summary>
        private bool _isValidating;

        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed")]
        public SsisSourceSelectorViewModel(ISsisSourceProvider sourceProvider,
            IDialogProvider dialogProvider, IDispatcher dispatcher, bool filteringAllowed, bool dialogButtonsAvailable,
            Action<FileSystemObject, ISsisSourceProvider> applyValidationConstraint)
        {
            // Each dependency is checked here so that later calls, including those made from
            // background tasks, can dereference them without further checks.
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
            _sourceProvider = sourceProvider;
            _dialogProvider = dialogProvider;
            _dispatcher = dispatcher;
            _applyValidationConstraint = applyValidationConstraint;

            // A snapshot of the provider's allowed versions taken at construction; later changes
            // on the provider are not reflected.
            AvailableVersions = new ObservableCollection<SqlServerVersion>(sourceProvider.AllowedVersions);
            PackagesRequiringPasswords = new ObservableCollection<FileSystemObject>();

            SsisCatalogAvailable = _sourceProvider.IsCatalogAvailable;

            // Routing through the SelectedType setter means picking a type also resets the
            // location, the connection string and FullyValid.
            ChangeSelectedTypeCommand = new RelayCommand<SsisLocationType>(x => SelectedType = x);
            SelectFileCommand = new RelayCommand(SelectFile);
            SelectFolderCommand = new RelayCommand(SelectFolder);
            EditFilterCommand = new RelayCommand(EditFilter);
            // The can-execute check is re-queried because the IsValidating setter calls
            // RaiseCanExecuteChanged.
            ValidateCommand = new RelayCommand(ValidateFromView, () => !IsValidating);
            UseSamePasswordCommand = new RelayCommand(UseSamePassword);

            // Filtering is offered only when the caller allows it and the provider exposes an
            // EditFilter action to raise.
            FilteringAvailable = filteringAllowed && sourceProvider.EditFilter != null;
            DialogButtonsAvailable = dialogButtonsAvailable;
        }

        private void UseSamePassword()
        {
            // With no packages listed there is no first password to copy, so nothing changes.
            if (PackagesRequiringPasswords.Count < 1)
            {
                return;
            }

            // The first package's password is copied to all of them, including the first. For
            // example, if "a" is typed on the first of three packages, all three end up with "a".
            var passwordForAll = PackagesRequiringPasswords[0].Password;
            PackagesRequiringPasswords.Each(x => x.Password = passwordForAll);
        }

        public void Validate(Action<bool> onComplete)
        {
            // The callback is stored and then invoked once by ValidationComplete, whether the run
            // succeeds, fails, or only moves to the password phase.
            _validationCompletionAction = onComplete;
            Validate();
        }

        private void ValidateFromView()
        {
            _validationCompletionAction = null;
            Validate();
        }

        private void Validate()
        {
            // Phase selects the step: location and package checks first, then password checks once
            // EnteringPasswords has been reached.
            if (Phase == SsisSelectorPhase.SelectingSource)
            {
                ValidateSelection();
            }
            else
            {
                ValidatePasswords();
            }
        }

        private void ValidatePasswords()
        {
            IsValidating = true;
            // The continuation runs on the caller's synchronization context, so it can update
            // bound properties and show dialogs. It runs whether or not the task faulted.
            Task.Factory.StartNew(LoadPackagesAndCheckPasswords)
                .ContinueWith(CheckIfAllPasswordsValid, TaskScheduler.FromCurrentSynchronizationContext());
        }

        private void LoadPackagesAndCheckPasswords()
        {
            // Only packages that are not yet Valid and that have a password entered are sent to
            // the provider. A repeated run therefore skips packages already confirmed, and leaves
            // blank entries alone.
            foreach (var item in SelectedLocation.DescendantsRequiringPasswords.Where(x =>
               x.PasswordValidationState != PasswordValidationState.Valid &&
               !string.IsNullOrEmpty(x.Password)))
            {
                var localItem = item;
                try
                {
                    var passwordState = _sourceProvider.CheckPasswordFor(item);
                    // The check runs inside the background task, so the state change is posted
                    // through the dispatcher to the object the view binds to.
                    _dispatcher.Invoke(() => localItem.PasswordValidationState = passwordState);
                }
                catch (Exception ex)
                {
                    // The exception is wrapped with the package path and rethrown, which faults
                    // the task and ends the loop at the first failing package.
                    // CheckIfAllPasswordsValid then shows the message.
                    throw new InvalidDataException(string.Format(CultureInfo.CurrentCulture, Msg.SsisSourceSelectorViewModel_While_checking_package___0_____1_, item.FullPath, ex.Message), ex);
                }
            }
        }

        private void CheckIfAllPasswordsValid(Task checkTask)
        {
            IsValidating = false;

            // Reading Exception here observes the fault; its InnerExceptions is never empty, so
            // the seedless Aggregate below cannot throw.
            if (checkTask.Exception != null)
            {
                _dialogProvider.ShowError(Msg.SsisSourceSelectorViewModel_Validation_failed,
                    checkTask.Exception.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y));
                ValidationComplete(false);
                return;
            }

            // Success means every package needing a password either still has a blank password or
            // was confirmed Valid. A package whose check returned another state makes the whole
            // run fail.
            var success = SelectedLocation.DescendantsRequiringPasswords.All(x =>
                string.IsNullOrEmpty(x.Password) || x.PasswordValidationState == PasswordValidationState.Valid);
            ValidationComplete(success);
        }

        private void ValidateSelection()
        {
            // If no location can be built, CreateSelectedLocation has already shown its error, so
            // failure is reported at once without starting a task.
            if (!CreateSelectedLocation())
            {
                ValidationComplete(false);
                return;
            }

            IsValidating = true;

            Task.Factory.StartNew(() =>
            {
                _applyValidationConstraint(SelectedLocation, _sourceProvider);
                // This fills the location's descendants with version and protection-level data,
                // which CheckForPasswords reads after the task ends.
                _sourceProvider.LoadChildrenWithVersionAndProtectionLevel(SelectedLocation);
            }).ContinueWith(CheckForPasswords, TaskScheduler.FromCurrentSynchronizationContext());
        }

        private void CheckForPasswords(Task loadTask)
        {
            IsValidating = false;

            if (loadTask.Exception != null)
            {
                _dialogProvider.ShowError(Msg.SsisSourceSelectorViewModel_Validation_failed,
                    loadTask.Exception.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y));
                ValidationComplete(false);
                return;
            }

            // The descendants are materialized once, because they are scanned several times below.
            var selectedLocationDescendants = SelectedLocation.GetAllDescendants().ToList();

            // Only the first failing package is named in the prompt. Answering Yes continues
            // despite the failure, while No ends the run as failed.
            if (selectedLocationDescendants.Any(PackageFailsValidation))
            {
                var packageWithError = selectedLocationDescendants
                    .First(PackageFailsValidation).FullPath;

                if (!_dialogProvider.ShowYesNo(DialogType.Error, Msg.SsisSourceSelectorViewModel_Validation_failed,
                    string.Format(CultureInfo.CurrentCulture, Properties.Images.SsisSourceSelectorViewModel_PackagesInvalid, packageWithError)))
                {
                    ValidationComplete(false);
                    return;
                }
            }

            // By default every descendant is considered. When the provider lists specific package
            // paths, only those paths are checked for protection level.
            Func<FileSystemObject, bool> checkPackageProtectionLevel = x => true;

            if (_sourceProvider.PackagesToCheckProtectionLevel.Count > 0)
            {
                checkPackageProtectionLevel = x => _sourceProvider.PackagesToCheckProtectionLevel.Contains(x.FullPath); 
            }

            // Matching packages are collected on the location itself, which is what
            // LoadPackagesAndCheckPasswords later iterates.
            selectedLocationDescendants
                .Where(checkPackageProtectionLevel)
                .Where(RequiresPassword)
                .Each(x => SelectedLocation.DescendantsRequiringPasswords.Add(x));

            if (SelectedLocation.DescendantsRequiringPasswords.Count > 0)
            {
                // The packages are also copied into the observable collection the view binds for
                // password entry.
                SelectedLocation.DescendantsRequiringPasswords.Each(PackagesRequiringPasswords.Add);

                // Validation reports false here because passwords are still outstanding; the next
                // Validate call goes to ValidatePasswords because of the new Phase.
                Phase = SsisSelectorPhase.EnteringPasswords;
                ValidationComplete(false);
            }
            else
            {
                ValidationComplete(true);
            }
        }

        private bool PackageFailsValidation(FileSystemObject x)
        {
            // When the provider restricts checking to listed paths, any package outside that list
            // is never treated as failing.
            if (_sourceProvider.PackagesToCheckProtectionLevel.Count > 0 &&
                !_sourceProvider.PackagesToCheckProtectionLevel.Contains(x.FullPath))
            {
                return false;
            }

            // Only files or catalog packages that the provider base also recognizes as a package
            // or executable template count. Folders and other objects never fail this check.
            var isPackage = (x.SsisLocationType == FileSystemObjectType.File || x.SsisLocationType == FileSystemObjectType.CatalogPackage)
                && SsisSourceProviderBase.IsPackageOrExecutableTemplate(x);
            var invalidVersion = isPackage && !IsAllowedVersion(x);
            var versionNotDetectedAndNeeded = x.SqlServerVersion == SqlServerVersion.Unknown;

            // Example: a .dtsx file with version Unknown fails, and so does one whose version is
            // not in AllowedVersions; a package with an allowed, known version passes.
            return isPackage && (invalidVersion || versionNotDetectedAndNeeded);
        }

        private bool IsAllowedVersion(FileSystemObject x)
        {
            // Unknown is accepted here regardless of the allowed list; PackageFailsValidation flags it on its own.
            return _sourceProvider.AllowedVersions.Contains(x.SqlServerVersion)
                || x.SqlServerVersion == SqlServerVersion.Unknown;
        }

        private void ValidationComplete(bool success)
        {
            // FullyValid is set before the callback runs, so the callback already sees the final
            // value.
            FullyValid = success;
            if (_validationCompletionAction != null)
            {
                _validationCompletionAction(success);
            }
        }

        private bool CreateSelectedLocation()
        {
            return CreateSelectedLocation(false);
        }

        /// <summary>
        /// This builds a location only when none exists, so a location set by the file or folder
        /// setters or by SetSelectedLocation is kept. With suppressDialogs set, failures return
        /// false silently.
        /// </summary>
        public bool CreateSelectedLocation(bool suppressDialogs)
        {
            if (SelectedLocation == null)
            {
                SqlConnectionStringBuilder builder = null;

                switch (SelectedType)
                {
                    case SsisLocationType.SqlServer:
                    case SsisLocationType.PackageStore:
                    case SsisLocationType.Catalog:
                        // A connection string counts as usable when it names a data source and
                        // either uses integrated security or has a user ID. For example, "Data
                        // Source=srv;Integrated Security=true" passes, while "Data Source=srv"
                        // alone does not.
                        var isValidConnection = false;
                        try
                        {
                            builder = new SqlConnectionStringBuilder(ConnectionString);
                            isValidConnection = !string.IsNullOrEmpty(builder.DataSource) &&
                                                (builder.IntegratedSecurity || !string.IsNullOrEmpty(builder.UserID));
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

                        if (!isValidConnection)
                        {
                            if (!suppressDialogs)
                            {
                                _dialogProvider.ShowError(Msg.SsisSourceSelectorViewModel_Connection_not_specified, Msg.SsisSourceSelectorViewModel_Please_specify_a_server_connection_);
                            }
                            return false;
                        }
                        break;
                    // File and Directory land here only when no path has produced a location, as
                    // do any other types.
                    default:
                        if (!suppressDialogs)
                        {
                            _dialogProvider.ShowError(Msg.SsisSourceSelectorViewModel_No_item_specified, Msg.SsisSourceSelectorViewModel_Please_choose_a_location_);
                        }
                        return false;
                }

                switch (SelectedType)
                {
                    case SsisLocationType.SqlServer:
                        // Server and package-store roots use "\\" as the path and the builder's
                        // representative name as the display name.
                        SelectedLocation = new FileSystemObject("\\", builder.RepresentativeName(), 0, FileSystemObjectType.Folder, DateTime.MinValue, DateTime.MinValue, true, null, PackageLocation.SqlServer)
                        {
                            ConnectionString = ConnectionString
                        };
                        break;
                    case SsisLocationType.PackageStore:
                        SelectedLocation = new FileSystemObject("\\", builder.RepresentativeName(), 0, FileSystemObjectType.Folder, DateTime.MinValue, DateTime.MinValue, true, null, PackageLocation.SsisServer)
                        {
                            ConnectionString = ConnectionString
                        };
                        break;
                    case SsisLocationType.Catalog:
                        if (string.IsNullOrEmpty(SelectedSourceChildItem))
                        {
                            if (!suppressDialogs)
                            {
                                _dialogProvider.ShowError(Msg.SsisSourceSelectorViewModel_No_catalog_selected, Msg.SsisSourceSelectorViewModel_Please_select_a_catalog_);
                            }
                            return false;
                        }
                        // The catalog path joins the data source and the catalog name with "|||".
                        // For example, data source "srv" and catalog "Cat" give "srv|||Cat".
                        SelectedLocation = new FileSystemObject(builder.DataSource + "|||" + SelectedSourceChildItem, builder.RepresentativeName(), 0, FileSystemObjectType.SsisCatalogFolder, DateTime.MinValue, DateTime.MinValue, true, null, PackageLocation.SsisCatalog)
                        {
                            ConnectionString = ConnectionString
                        };
                        break;
                }
                if(SelectedLocation == null)
                {
                    return false;
                }
            }
            return true;
        }

        #region Commands
        public RelayCommand<SsisLocationType> ChangeSelectedTypeCommand { get; private set; }
        public RelayCommand SelectFileCommand { get; private set; }
        public RelayCommand SelectFolderCommand { get; private set; }
        public RelayCommand EditFilterCommand { get; private set; }
        public RelayCommand ValidateCommand { get; private set; }
        public RelayCommand UseSamePasswordCommand { get; private set; }
        #endregion

        #region Properties
        public SsisLocationType SelectedType
        {
            get { return _selectedType; }
            set
            {
                // Re-selecting the current type is ignored, so the location and the connection
                // string are only reset on a real change.
                if (_selectedType == value)
                {
                    return;
                }

                _selectedType = value;
                SelectedLocation = null;
                // The ConnectionString setter turns null into an empty string, so this clears the
                // field.
                ConnectionString = null;
                FullyValid = false;

                // The connection-string input applies to every type except File and Directory, and
                // SQL Server logins apply to every type except Catalog.
                IsConnectionStringLocation = _selectedType != SsisLocationType.File && _selectedType != SsisLocationType.Directory;
                IsSqlServerSecurityAllowed = _selectedType != SsisLocationType.Catalog;
                SourceRequiresChildItem = _selectedType == SsisLocationType.Catalog;
                SourceChildItemName = _selectedType == SsisLocationType.Catalog ? Msg.SsisSourceSelectorViewModel_Catalog : null;
                SourceChildItemsLoader = _selectedType == SsisLocationType.Catalog
                    ? new Func<string, IEnumerable<string>>(_sourceProvider.LoadCatalogItems)
                    : _ => Enumerable.Empty<string>();

                // Switching back to File or Directory rebuilds the location from the path kept
                // earlier, so the user does not have to browse again.
                if (_selectedType == SsisLocationType.File && !string.IsNullOrEmpty(FilePath))
                {
                    CreateRootFileObject();
                }

                if (_selectedType == SsisLocationType.Directory && !string.IsNullOrEmpty(FolderPath))
                {
                    CreateRootFileSystemObject(_folderPath, FileSystemObjectType.Folder, PackageLocation.File);
                }

                RaisePropertyChanged("SelectedType");
            }
        }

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

                // Each new path builds a fresh root object, replacing any location built before.
                CreateRootFileObject();
                RaisePropertyChanged("FilePath");
            }
        }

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

                CreateRootFileSystemObject(_folderPath, FileSystemObjectType.Folder, PackageLocation.File);
                RaisePropertyChanged("FolderPath");
            }
        }

        public string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                // Null is normalized to empty, so assigning null when the field is already empty
                // raises no change.
                var convertedValue = value ?? string.Empty;
                if (_connectionString == convertedValue)
                {
                    return;
                }
                FullyValid = false;
                _connectionString = convertedValue;
                RaisePropertyChanged("ConnectionString");
            }
        }

        public bool IsConnectionStringLocation
        {
            get
            {
                return _isConnectionStringLocation;
            }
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
            get
            {
                return _dialogButtonsAvailable;
            }
            set
            {
                if (_dialogButtonsAvailable == value)
                {
                    return;
                }
                _dialogButtonsAvailable = value;
                RaisePropertyChanged("DialogButtonsAvailable");
            }
        }

        /// <summary>
        /// Null until a path is set, SetSelectedLocation is called, or CreateSelectedLocation
        /// builds it from a connection string. It is cleared whenever SelectedType changes.
        /// </summary>
        public FileSystemObject SelectedLocation { get; private set; }

        public bool SourceRequiresChildItem
        {
            get
            {
                return _sourceRequiresChildItem;
            }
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
            get
            {
                return _sourceChildItemName;
            }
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

        public string SelectedSourceChildItem
        {
            get
            {
                return _selectedSourceChildItem;
            }
            set
            {
                if (_selectedSourceChildItem == value)
                {
                    return;
                }

                // Changing the catalog name invalidates any earlier validation result.
                FullyValid = false;
                _selectedSourceChildItem = value;
                RaisePropertyChanged("SelectedSourceChildItem");
            }
        }

        public Func<string, IEnumerable<string>> SourceChildItemsLoader
        {
            get
            {
                return _sourceChildItemsLoader;
            }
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

        public ObservableCollection<SqlServerVersion> AvailableVersions { get; private set; }
        public ObservableCollection<FileSystemObject> PackagesRequiringPasswords { get; private set; }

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

        /// <summary>
        /// This is set only by ValidationComplete, and reset to false by the input setters.
        /// </summary>
        public bool FullyValid
        {
            get { return _fullyValid; }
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

        public void SetSelectedLocation(FileSystemObject value)
        {
            // Assigning SelectedType below clears SelectedLocation whenever the type actually
            // changes. The file and folder cases then rebuild a fresh root from the path, while
            // the server cases leave it null for CreateSelectedLocation to rebuild from the
            // connection string.
            SelectedLocation = value;
            if (value == null)
            {
                // A null value resets the selector to the File type.
                SelectedType = SsisLocationType.File;
                return;
            }

            switch (value.Location)
            {
                case PackageLocation.File:
                case PackageLocation.CompiledProject:
                case PackageLocation.SsisProject:
                    // Only the listed object types set a path; any other type under these
                    // locations leaves the inputs unchanged.
                    switch (value.SsisLocationType)
                    {
                        case FileSystemObjectType.File:
                        case FileSystemObjectType.SsisSolution:
                        case FileSystemObjectType.SsisProject:
                            SelectedType = SsisLocationType.File;
                            FilePath = value.FullPath;
                            break;
                        case FileSystemObjectType.Folder:
                        case FileSystemObjectType.Drive:
                            SelectedType = SsisLocationType.Directory;
                            FolderPath = value.FullPath;
                            break;
                    }
                    break;
                case PackageLocation.SqlServer:
                    SelectedType = SsisLocationType.SqlServer;
                    ConnectionString = value.ConnectionString;
                    break;
                case PackageLocation.SsisServer:
                    SelectedType = SsisLocationType.PackageStore;
                    ConnectionString = value.ConnectionString;
                    break;
                case PackageLocation.SsisCatalog:
                    SelectedType = SsisLocationType.Catalog;
                    ConnectionString = value.ConnectionString;
                    // The catalog name is read back out of the location through the wrapper, so
                    // the catalog input shows the same catalog.
                    SelectedSourceChildItem = Common.Sql.Models.SsisCatalogPackageLocationWrapper.Create(value).CatalogName;
                    break;
            }
        }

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
                // Raising can-execute here is what re-enables ValidateCommand once the background
                // work's continuation sets this back to false.
                ValidateCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged("IsValidating");
            }
        }

        #endregion
        #region General Methods

        private bool RequiresPassword(FileSystemObject x)
        {
            // EncryptAllWithPassword always needs a password. EncryptSensitiveWithPassword needs
            // one only when the provider demands sensitive passwords, or when the package lives in
            // SQL Server or the package store.
            return x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword
                   || (x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword &&
                       (_sourceProvider.RequiresEncryptSensitivePasswords || x.Location == PackageLocation.SqlServer ||
                        x.Location == PackageLocation.SsisServer));
        }

        private void EditFilter()
        {
            // The provider's EditFilter action is raised through the helper.
            Common.Helper.ActionExtensions.Raise(_sourceProvider.EditFilter);
        }

        private void SelectFolder()
        {
            string folder;
            // FolderPath is set only when the dialog returns true, so cancelling keeps the current
            // folder.
            if (_dialogProvider.GetFolder(out folder, Msg.SsisSourceSelectorViewModel_Select_SSIS_Folder,
                                          string.Empty))
            {
                FolderPath = folder;
            }
        }

        private void SelectFile()
        {
            string fileName;
            // The dialog filters on *.dtsx, and FilePath changes only when a file is chosen.
            if (_dialogProvider.GetOpenFileName(out fileName, "*.dtsx", Msg.SsisSourceSelectorViewModel_AllItemsFilter,
                                                Msg.SsisSourceSelectorViewModel_Select_SSIS_File, string.Empty))
            {
                FilePath = fileName;
            }
        }

        private void CreateRootFileObject()
        {
            // A null or extensionless path keeps the File type and the File location.
            var extension = Path.GetExtension(FilePath);
            var fileSystemObjectType = FileSystemObjectType.File;
            var packageLocation = PackageLocation.File;
            if(!string.IsNullOrEmpty(extension))
            {
                // For example, "p.ispac" in any letter case is marked as a compiled project, and
                // its object type still comes from PackageHelper.
                if (string.Equals(extension, ".ispac", StringComparison.OrdinalIgnoreCase))
                {
                    packageLocation = PackageLocation.CompiledProject;
                }
                fileSystemObjectType = PackageHelper.DetectFileSystemType(extension);
            }
            CreateRootFileSystemObject(FilePath, fileSystemObjectType, packageLocation);
        }

        private void CreateRootFileSystemObject(string path, FileSystemObjectType type, PackageLocation locationType)
        {
            var name = Path.GetFileName(path);
            // A root path has no file name; for example, "C:\\" gives an empty name, so the whole
            // path is used as the display name.
            if (string.IsNullOrEmpty(name))
            {
                name = path;
            }

            // The new root has no children and is stamped with the current UTC time; its children
            // are loaded later during validation.
            SelectedLocation = new FileSystemObject(path, name, 0, type, DateTime.UtcNow, DateTime.UtcNow, false, Enumerable.Empty<FileSystemObject>(), locationType);
        }
        #endregion

    }
}
