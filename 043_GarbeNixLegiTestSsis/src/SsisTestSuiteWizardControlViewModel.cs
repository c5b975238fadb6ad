/*
 * Drives a four-step wizard that gathers SSIS packages from a file, a SQL Server (msdb) or an
 * SSISDB catalog and reads them for test generation. The constructor registers one forward
 * validator per step, and each validator either shows an error and returns or calls its onComplete
 * callback once its work is done. Selecting the source builds a root FileSystemObject in
 * _rootLocation and loads its tree on a background task. Selecting packages finds the ones that
 * need passwords, and entering passwords validates them through the source provider. Specifying
 * options reads the chosen packages into PackageCarbonTrees. Background loops report progress and
 * push UI-bound state back through Dispatch while IsBusy is set.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.CarbonFramework;
using GarbeNix.Common;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Ssis.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Sql.Enums;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Ssis
{
    public class SsisTestSuiteWizardControlViewModel : WizardEditorViewModel<SsisTestSuiteWizardStep>
    {
        /// <summary>
        /// Kept in step with FilePath: true when a non-blank path doesn't end in .ispac.
        /// </summary>
        private bool _isExternalToProjectScope;
        private readonly ISsisSourceProvider _sourceProvider;
        private readonly ISsisActionProvider _actionProvider;
        /// <summary>
        /// Database name used in the connection string when the source is a catalog; other server
        /// sources use msdb.
        /// </summary>
        private const String CommonCatalogName = "SSISDB";

        private SsisLocationType _source;
        private String _filePath;
        private String _serverName;
        /// <summary>
        /// Root of the loaded tree, replaced by CreateRootLocation each time ConnectTask runs, then
        /// filled by the source provider and added to RootItems.
        /// </summary>
        private FileSystemObject _rootLocation;
        private Boolean _anyPasswordsRequired;
        private String _busyContent;
        /// <summary>
        /// These three option flags default to true and are only exposed through their properties
        /// here.
        /// </summary>
        private bool _executeIndividualTasks = true;
        private bool _generateDataFlowTargetTests = true;
        private bool _generateExecuteSqlTests = true;

        public SsisTestSuiteWizardControlViewModel(IDispatcher dispatcher,
                                                   IExtendedDialogProvider dialogProvider,
                                                   ITestSuite targetSuite,
                                                   ITestGroup targetGroup,
                                                   ITest targetTest,
                                                   ISsisSourceProvider sourceProvider,
                                                   ISsisActionProvider actionProvider)
            : base(dispatcher, dialogProvider, targetSuite, targetGroup, targetTest)
        {
            // Both providers are required, because every background step calls one of them.
            if (sourceProvider == null)
                throw new ArgumentNullException("sourceProvider");

            if (actionProvider == null)
                throw new ArgumentNullException("actionProvider");

            _sourceProvider = sourceProvider;
            _actionProvider = actionProvider;

            // Commands and collections are created before the validators are registered, so every
            // validator can use them.
            BrowseForFileCommand = new RelayCommand(BrowseForFile);
            SelectionCommand = new RelayCommand<bool>(SetRootItemsIsSelected);
            ChangeSourceCommand = new RelayCommand<SsisLocationType>(x => Source = x);
            RootItems = new ObservableCollection<FileSystemObject>();
            ItemsRequiringPasswords = new ObservableCollection<FileSystemObject>();
            PackageCarbonTrees = new Dictionary<FileSystemObject, Byte[]>();

            // Order of steps: source, packages, passwords, options; each handler receives the
            // callback it must raise to let the step finish.
            RegisterForwardValidator(SsisTestSuiteWizardStep.SelectSource, OnSourceSelected);
            RegisterForwardValidator(SsisTestSuiteWizardStep.SelectPackages, OnPackagesSelected);
            RegisterForwardValidator(SsisTestSuiteWizardStep.EnterPasswords, OnPasswordsEntered);
            RegisterForwardValidator(SsisTestSuiteWizardStep.SpecifyOptions, OnOptionsSpecified);
        }

        public RelayCommand<Boolean> SelectionCommand { get; private set; }

        /// <summary>
        /// Select-all / select-none for the tree: only nodes marked IsSelectable by ConnectTask are
        /// changed, so other nodes keep the state they were given.
        /// </summary>
        private void SetRootItemsIsSelected(Boolean isSelected)
        {
            RootItems
            .SelectMany(x => x.Flatten(i => i.Children).Where(i => i.IsSelectable))
            .Each(x => x.IsSelected = isSelected);
        }

        private void OnOptionsSpecified(Action onComplete)
        {
            // Takes every selected node, but a node that needs a password is kept only if its
            // password was validated. Example: three packages are selected and one is encrypted
            // with a password that failed its check, so two are loaded.
            var selectedItems = RootItems
                        .SelectMany(x => x.Flatten(i => i.Children))
                        .Where(i => i.IsSelected && (!RequiresPassword(i) || i.PasswordValidationState == PasswordValidationState.Valid))
                        .ToList();

            LoadPackages(selectedItems, onComplete);
        }

        private void OnPasswordsEntered(Action onComplete)
        {
            // When the package step found no protected packages, this step has nothing to check
            // and finishes at once.
            if (!ItemsRequiringPasswords.Any())
            {
                onComplete.Raise();
                return;
            }

            // Packages with a blank password are not passed to CheckPasswords, so their validation
            // state is not updated here.
            var selectedItems = ItemsRequiringPasswords.Where(x => !String.IsNullOrWhiteSpace(x.Password)).ToList();

            // This blocks only when every selected item needs a password and none was entered.
            // If some items have no protection, the step can go ahead with those items alone.
            if (!selectedItems.Any() &&
                ItemsRequiringPasswords.Count == RootItems.SelectMany(x => x.Flatten(i => i.Children)).Count(x => x.IsSelectable && x.IsSelected))
            {
                DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_OnPasswordsEntered_No_passwords_entered,
                                         Strings.SsisTestSuiteWizardControlViewModel_OnPasswordsEntered_Please_enter_the_password_for_at_least_one_package_);
                return;
            }

            // Example: three selectable packages are selected, two need passwords and none was
            // entered. The counts 2 and 3 differ, so CheckPasswords runs with an empty list and
            // the step completes.
            CheckPasswords(selectedItems,
                           () =>
                           {
                               // All over an empty list is true, which is what lets the
                               // password-free case above pass. One wrong password blocks the
                               // step, even if the others are valid.
                               if (selectedItems.All(x => x.PasswordValidationState == PasswordValidationState.Valid))
                               {
                                   onComplete.Raise();
                               }
                               else
                               {
                                   DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_OnPasswordsEntered_Invalid_passwords_found,
                                                            Strings.SsisTestSuiteWizardControlViewModel_OnPasswordsEntered_Please_ensure_the_correct_password_is_entered_for_each_package_you_wish_to_test_);
                               }
                           });
        }

        private void OnPackagesSelected(Action onComplete)
        {
            // Unlike the select-all command, this collects selected nodes at any level, not just
            // selectable ones; an empty result stops the step.
            var fileSystemObjects = RootItems
                                    .SelectMany(x => x.Flatten(i => i.Children))
                                    .Where(x => x.IsSelected)
                                    .ToList();

            if (!fileSystemObjects.Any())
            {
                DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_OnPackagesSelected_No_packages_selected,
                                         Strings.SsisTestSuiteWizardControlViewModel_OnPackagesSelected_Please_select_at_least_one_package_for_which_to_generate_tests_);
                return;
            }

            // Finishes asynchronously: ProcessSelectedItems raises onComplete after it has
            // classified every package.
            ProcessSelectedItems(fileSystemObjects, onComplete);
        }

        /// <summary>
        /// Also written by the FilePath setter. Raises a change notification only when the value
        /// really changes.
        /// </summary>
        public Boolean IsExternalToProjectScope
        {
            get { return _isExternalToProjectScope; }
            set
            {
                if (_isExternalToProjectScope == value)
                    return;

                _isExternalToProjectScope = value; RaisePropertyChanged(() => IsExternalToProjectScope);
            }
        }

        private void OnSourceSelected(Action onComplete)
        {
            // Only the input the chosen source needs is checked: a file path for File, a server
            // name for every other location type.
            if (Source == SsisLocationType.File)
            {
                if (String.IsNullOrWhiteSpace(FilePath))
                {
                    DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_OnSourceSelected_No_file_selected,
                                             Strings.SsisTestSuiteWizardControlViewModel_OnSourceSelected_Please_enter_the_path_of_the_solution__project_or_package_);
                    return;
                }
            }
            else
            {
                if (String.IsNullOrWhiteSpace(ServerName))
                {
                    DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_OnSourceSelected_No_server_name_entered,
                                             Strings.SsisTestSuiteWizardControlViewModel_OnSourceSelected_Please_enter_the_name_of_the_server_to_connect_to_);
                    return;
                }
            }

            IsBusy = true;
            // The old tree is removed before loading, so an earlier connection's items never stay
            // beside the new root.
            RootItems.Clear();

            // ConnectTask runs as a separate task. It adds the new root and raises onComplete
            // through Dispatch, and it clears IsBusy in every case.
            Task.Factory.StartNew(() => ConnectTask(onComplete));
        }

        /// <summary>
        /// Set at the end of ProcessSelectedItems from whether any package needs a password.
        /// </summary>
        public Boolean AnyPasswordsRequired
        {
            get { return _anyPasswordsRequired; }
            set
            {
                if (_anyPasswordsRequired == value)
                    return;

                _anyPasswordsRequired = value; RaisePropertyChanged(() => AnyPasswordsRequired);
            }
        }

        private void BrowseForFile()
        {
            String path;

            // FilePath is replaced only when the dialog returns true. Its setter then recomputes
            // IsExternalToProjectScope.
            if (DialogProvider.GetOpenFileName(out path,
                                               "*",
                                               Strings.SsisTestSuiteWizardControlViewModel_BrowseForFile_Filter,
                                               Strings.SsisTestSuiteWizardControlViewModel_BrowseForFile_Select_source_file,
                                               null))
            {
                FilePath = path;
            }
        }

        public RelayCommand BrowseForFileCommand { get; private set; }

        public Boolean ExecuteIndividualTasks
        {
            get { return _executeIndividualTasks; }
            set
            {
                if (_executeIndividualTasks == value)
                {
                    return;
                }

                _executeIndividualTasks = value;
                RaisePropertyChanged(() => ExecuteIndividualTasks);
            }
        }

        public Boolean GenerateDataFlowTargetTests
        {
            get { return _generateDataFlowTargetTests; }
            set
            {
                if (_generateDataFlowTargetTests == value)
                {
                    return;
                }

                _generateDataFlowTargetTests = value;
                RaisePropertyChanged(() => GenerateDataFlowTargetTests);
            }
        }

        public Boolean GenerateExecuteSqlTests
        {
            get { return _generateExecuteSqlTests; }
            set
            {
                if (_generateExecuteSqlTests == value)
                {
                    return;
                }

                _generateExecuteSqlTests = value;
                RaisePropertyChanged(() => GenerateExecuteSqlTests);
            }
        }

        /// <summary>
        /// Switching source discards the loaded tree, since it belongs to the previous location
        /// type.
        /// </summary>
        public SsisLocationType Source
        {
            get { return _source; }
            set
            {
                if (_source == value)
                    return;

                _source = value;
                RootItems.Clear();
                RaisePropertyChanged(() => Source);
            }
        }

        public String FilePath
        {
            get { return _filePath; }
            set
            {
                if (_filePath == value)
                    return;

                _filePath = value;

                // Example: "C:\work\Pack.dtsx" gives true; "C:\work\Proj.ISPAC " gives false,
                // because trailing spaces are trimmed and the comparison ignores case.
                IsExternalToProjectScope = !String.IsNullOrWhiteSpace(_filePath) &&
                                           !_filePath.TrimEnd().EndsWith(".ispac", StringComparison.OrdinalIgnoreCase);

                RaisePropertyChanged(() => FilePath);
            }
        }

        public String ServerName
        {
            get { return _serverName; }
            set
            {
                if (_serverName == value)
                    return;

                _serverName = value; RaisePropertyChanged(() => ServerName);
            }
        }
        /// <summary>
        /// Builds _rootLocation for a file source. An .ispac extension marks a compiled project,
        /// and any non-empty extension lets PackageHelper pick the object type. A path without an
        /// extension stays a File at a File location.
        /// </summary>
        private void CreateRootFileObject()
        {
            String fullPath = FilePath;
            String extension = Path.GetExtension(fullPath);

            FileSystemObjectType fileSystemObjectType = FileSystemObjectType.File;

            PackageLocation pkgLocation = PackageLocation.File;
            if (!String.IsNullOrEmpty(extension))
            {
                if (String.Equals(extension, ".ispac", StringComparison.OrdinalIgnoreCase))
                {
                    pkgLocation = PackageLocation.CompiledProject;
                }

                fileSystemObjectType = PackageHelper.DetectFileSystemType(extension);
            }

            String fileName = Path.GetFileName(fullPath);
            // Path.GetFileName returns an empty string for a path ending in a separator, for
            // example "C:\pkgs\". The full path is then used as the display name.
            if (String.IsNullOrEmpty(fileName))
            {
                fileName = fullPath;
            }

            _rootLocation = new FileSystemObject(FilePath,
                                                 fileName,
                                                 0,
                                                 fileSystemObjectType,
                                                 DateTime.UtcNow,
                                                 DateTime.UtcNow,
                                                 false,
                                                 Enumerable.Empty<FileSystemObject>(),
                                                 pkgLocation);

            // Solutions and projects also record the path they were opened from in OriginalSource.
            if (fileSystemObjectType == FileSystemObjectType.SsisSolution ||
                fileSystemObjectType == FileSystemObjectType.SsisProject)
            {
                _rootLocation.OriginalSource = fullPath;
            }
        }

        /// <summary>
        /// Runs off the UI thread, so every UI-bound change goes through Dispatch. On failure the
        /// exception is shown and onComplete is not raised, so the source step does not finish. The
        /// finally block clears IsBusy on every path, including the early return.
        /// </summary>
        private void ConnectTask(Action onComplete)
        {
            try
            {
                if (!CreateRootLocation()) { return; }

                // The provider fills the root's children; the loop after it works on the whole
                // resulting tree.
                _sourceProvider.LoadChildren(_rootLocation);

                // Each node returned by Flatten gets the root's connection string. It becomes
                // selectable only if IsValidSelection allows it, and selectable nodes start out
                // selected.
                _rootLocation.Flatten(x => x.Children)
                    .Each(item =>
                    {
                        item.ConnectionString = _rootLocation.ConnectionString;
                        item.IsSelectable = IsValidSelection(item);
                        item.IsSelected = item.IsSelectable;
                    });

                // The root joins the bound collection on the dispatcher, and only then is the step
                // completed.
                Dispatch(() =>
                {
                    RootItems.Add(_rootLocation);
                    onComplete.Raise();
                });
            }
            catch (Exception exc)
            {
                Dispatch(() => DialogProvider.ShowException(exc, Strings.SsisTestSuiteWizardControlViewModel_ConnectTask_loading_items, true, GetType().Assembly));
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Returns false only when the file path is blank. The SQL Server and Catalog cases share
        /// the connection-based builder, which always returns true.
        /// </summary>
        private Boolean CreateRootLocation()
        {
            switch (Source)
            {
                case SsisLocationType.SqlServer:
                case SsisLocationType.Catalog:
                    if (!CreateConnectionRootLocation())
                    {
                        return false;
                    }
                break;
                case SsisLocationType.File:
                    if (String.IsNullOrWhiteSpace(FilePath))
                    {
                        // Shown through Dispatch because this runs on ConnectTask's background
                        // task.
                        Dispatch(() => DialogProvider.ShowError(Strings.SsisTestSuiteWizardControlViewModel_CreateRootLocation_File_not_specified,
                                                               Strings.SsisTestSuiteWizardControlViewModel_CreateRootLocation_Please_specify_a_source_file_));
                        return false;
                    }
                    CreateRootFileObject();
                    break;
            }

            return true;
        }

        /// <summary>
        /// Builds a server root with no children yet. A catalog root's path is ServerName followed
        /// by "|||SSISDB", and a SQL Server root's path is a single backslash. A malformed
        /// connection string makes SqlConnectionStringBuilder throw, which ConnectTask catches and
        /// shows.
        /// </summary>
        private Boolean CreateConnectionRootLocation()
        {
            String connectionString = GenerateConnectionString();

            var connectionStringBuilder = new SqlConnectionStringBuilder(connectionString);

            _rootLocation = Source == SsisLocationType.Catalog ?
                                                              new FileSystemObject(ServerName + "|||SSISDB",
                                                                                   connectionStringBuilder.RepresentativeName(),
                                                                                   0,
                                                                                   FileSystemObjectType.SsisCatalog,
                                                                                   DateTime.MinValue,
                                                                                   DateTime.MinValue,
                                                                                   true,
                                                                                   null,
                                                                                   PackageLocation.SsisCatalog)
                                                            {
                                                                ConnectionString = connectionString
                                                            } :
                                                              new FileSystemObject(@"\",
                                                                                   connectionStringBuilder.RepresentativeName(),
                                                                                  0,
                                                                                  FileSystemObjectType.SqlServer,
                                                                                  DateTime.MinValue,
                                                                                  DateTime.MinValue,
                                                                                  true,
                                                                                  null,
                                                                                  PackageLocation.SqlServer)
                                                            {
                                                                ConnectionString = connectionString
                                                            };
            return true;
        }

        /// <summary>
        /// Fills the resource format string with ServerName and the database name, in that order.
        /// Invariant culture keeps the text the same whatever the user's locale.
        /// </summary>
        public String GenerateConnectionString()
        {
            var databaseName = Source == SsisLocationType.Catalog ? CommonCatalogName : "msdb";

            return String.Format(CultureInfo.InvariantCulture, Strings.SsisTestSuiteWizardControlViewModel_GenerateConnectionString_Format, ServerName, databaseName);
        }

        /// <summary>
        /// Runs on a background task. For each selected package it asks the source provider to
        /// assign its SQL Server version, then uses RequiresPassword to decide whether the package
        /// goes into ItemsRequiringPasswords. The list is cleared first, so going back and
        /// re-selecting never keeps stale entries.
        /// </summary>
        private void ProcessSelectedItems(IList<FileSystemObject> fileSystemObjects, Action onComplete)
        {
            if (fileSystemObjects == null)
                throw new ArgumentNullException("fileSystemObjects");

            IsBusy = true;
            ItemsRequiringPasswords.Clear();

            Task.Factory.StartNew(() =>
                                  {
                                      try
                                      {
                                          for (int index = 0; index < fileSystemObjects.Count; index++)
                                          {
                                              var item = fileSystemObjects[index];
                                              // The for-loop variable is a single variable shared
                                              // by all iterations, so this copy makes the
                                              // dispatched message show the position of this
                                              // iteration rather than a later value.
                                              var index1 = index;

                                              Dispatch(() => BusyContent
                                                             = String.Format(CultureInfo.CurrentCulture,
                                                                             Strings.SsisTestSuiteWizardControlViewModel_CheckPasswords_Checking_package___0_____1__of__2__,
                                                                             item.Name, index1 + 1, fileSystemObjects.Count));

                                              // This call sets the version and protection level
                                              // that RequiresPassword reads next.
                                              _sourceProvider.AssignSqlServerVersion(item, true);

                                              if (RequiresPassword(item))
                                              {
                                                  Dispatch(() => ItemsRequiringPasswords.Add(item));
                                              }
                                          }
                                      }
                                      catch (Exception exc)
                                      {
                                          Dispatch(() => DialogProvider.ShowException(exc, Strings.SsisTestSuiteWizardControlViewModel_ProcessSelectedItems_checking_packages, true, typeof (SsisTestSuiteWizardControlViewModel).Assembly));
                                      }
                                      finally
                                      {
                                          // Runs even after an exception, so the wizard still
                                          // finishes the step with the packages classified before
                                          // the failure. AnyPasswordsRequired is recomputed here
                                          // for the password step.
                                          Dispatch(() =>
                                                   {
                                                       IsBusy = false;
                                                       AnyPasswordsRequired = ItemsRequiringPasswords.Any();
                                                       onComplete.Raise();
                                                   });
                                      }
                                  });
        }

        public ObservableCollection<FileSystemObject> RootItems { get; private set; }

        public ObservableCollection<FileSystemObject> ItemsRequiringPasswords { get; private set; }

        /// <summary>
        /// Holds the converted tree for each package read by LoadPackages, keyed by the package
        /// node. Assignment by key replaces an earlier entry for the same node.
        /// </summary>
        public Dictionary<FileSystemObject, Byte[]> PackageCarbonTrees { get; private set; }

        public RelayCommand<SsisLocationType> ChangeSourceCommand { get; private set; }

        /// <summary>
        /// Passed straight through from the source provider.
        /// </summary>
        public Boolean IsCatalogAvailable
        {
            get { return _sourceProvider.IsCatalogAvailable; }
        }

        /// <summary>
        /// A package needs a password when its version couldn't be read because of password
        /// encryption, or when its protection level encrypts all data or only sensitive data with a
        /// password.
        /// </summary>
        private static Boolean RequiresPassword(FileSystemObject item)
        {
            return item.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption ||
                   item.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword ||
                   item.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword;
        }

        /// <summary>
        /// Only nodes of type File whose FullPath doesn't end in .ispac can be chosen; nodes of any
        /// other FileSystemObjectType are never selectable.
        /// </summary>
        private static Boolean IsValidSelection(FileSystemObject fileSystemObject)
        {
            return (fileSystemObject.SsisLocationType == FileSystemObjectType.File ||
                    fileSystemObject.SsisLocationType == FileSystemObjectType.File) &&
                   !fileSystemObject.FullPath.EndsWith(".ispac", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Progress text for the busy indicator. CheckPasswords and LoadPackages reset it to empty
        /// when they finish; ProcessSelectedItems leaves its last message.
        /// </summary>
        public String BusyContent
        {
            get { return _busyContent; }
            set
            {
                if (_busyContent == value)
                    return;

                _busyContent = value; RaisePropertyChanged(() => BusyContent);
            }
        }

        /// <summary>
        /// A null list returns without raising onComplete, so the step never completes. Otherwise
        /// each package is checked on a background task and its PasswordValidationState is set on
        /// the dispatcher. onComplete is raised in the finally block, and the caller then inspects
        /// those states.
        /// </summary>
        private void CheckPasswords(IList<FileSystemObject> fileSystemObjects, Action onComplete)
        {
            if (fileSystemObjects == null)
                return;

            IsBusy = true;

            Task.Factory.StartNew(() =>
            {
                try
                {
                    for (var index = 0; index < fileSystemObjects.Count; index++)
                    {
                        var item = fileSystemObjects[index];
                        var index1 = index;

                        Dispatch(() => BusyContent
                            = String.Format(CultureInfo.CurrentCulture,
                                            Strings.SsisTestSuiteWizardControlViewModel_CheckPasswords_Checking_package___0_____1__of__2__,
                                            item.Name, index1 + 1, fileSystemObjects.Count));

                        // Each result is read on the background task and only assigned to the
                        // bound item through Dispatch.
                        var passwordValidationState = _sourceProvider.CheckPasswordFor(item);

                        Dispatch(() => item.PasswordValidationState = passwordValidationState);
                    }
                }
                catch (Exception exc)
                {
                    Dispatch(() => DialogProvider.ShowException(exc, Strings.SsisTestSuiteWizardControlViewModel_CheckPasswords_checking_passwords, true, typeof(SsisTestSuiteWizardControlViewModel).Assembly));
                }
                finally
                {
                    Dispatch(() =>
                    {
                        IsBusy = false;
                        BusyContent = String.Empty;
                        onComplete.Raise();
                    });
                }
            });
        }

        /// <summary>
        /// Reads each package through the action provider and stores its converted tree in
        /// PackageCarbonTrees. A null list returns without raising onComplete.
        /// </summary>
        private void LoadPackages(IList<FileSystemObject> fileSystemObjects, Action onComplete)
        {
            if (fileSystemObjects == null)
                return;

            IsBusy = true;

            Task.Factory.StartNew(
                () =>
                {
                    try
                    {
                        for (int index = 0; index < fileSystemObjects.Count; index++)
                        {
                            var item = fileSystemObjects[index];
                            var index1 = index;

                            Dispatch(() => BusyContent = String.Format(CultureInfo.CurrentCulture, Strings.SsisTestSuiteWizardControlViewModel_LoadPackages_Loading_package___0_____1__of__2__, item.Name, index1 + 1, fileSystemObjects.Count));

                            // An exception here ends the loop, so later packages are not read.
                            // onComplete is still raised from the finally block.
                            var packageItem = _actionProvider.ReadCarbonTree(item);

                            // Written from the background task rather than through Dispatch.
                            PackageCarbonTrees[item] = CarbonWriter.ConvertTree(packageItem);
                        }
                    }
                    catch (Exception exc)
                    {
                        Dispatch(() => DialogProvider.ShowException(exc, Strings.SsisTestSuiteWizardControlViewModel_LoadPackages_reading_packages, true, typeof(SsisTestSuiteWizardControlViewModel).Assembly));
                    }
                    finally
                    {
                        Dispatch(() =>
                                 {
                                     IsBusy = false;
                                     BusyContent = String.Empty;
                                     onComplete.Raise();
                                 });
                    }
                });
        }
    }
}
