/*
 * Backs a wizard that builds SSAS test suites. The user names a server, loads and picks a
 * database, selects cubes or tables, and chooses which kinds of tests to generate. The constructor
 * registers forward validators for the server/database, item-selection and options steps; each one
 * either shows an error and returns, so the wizard stays put, or raises its completion callback.
 * Database listing and server validation run on background tasks and return their results through
 * Dispatch or a continuation on the captured synchronization context. IsDatabaseTabular1200, set
 * during validation, decides whether the item tree offers tables or cubes and which word the limit
 * label uses.
 */
namespace GarbeNix.LegiTest.Ssas.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Threading.Tasks;
    using App.Ssas.TestSuiteWizard;
    using Common;
    using Common.Helper;
    using CarbonFramework;
    using CarbonFramework.Providers;
    using Contracts.Core;
    using Helpers;
    using Properties;
    using Enums;
    using UI.Dialog;
    using UI.Helper;
    using UI.Activities;

    public class SsasTestSuiteWizardControlViewModel :
        WizardEditorViewModel<SsasTestSuiteWizardStep>,
        IProgressReporter
    {
        /// <summary>
        /// Raw text as entered, which may hold parameters or environment variables; every server
        /// access goes through EffectiveServerName instead.
        /// </summary>
        private string _serverName;
        private string _databaseName;
        private bool _databasesLoading;
        private bool _isDatabaseTabular1200;
        /// <summary>
        /// Label text for the generation limit, kept in step with IsDatabaseTabular1200 by
        /// UpdateCheckBoxVisibility.
        /// </summary>
        private string _limitAttributeGenerationTextText;

        /// <summary>
        /// Every test kind starts switched on, so ValidateOptions passes unless the user clears all
        /// six.
        /// </summary>
        private bool _generateMeasureTests = true;
        private bool _generateTableRowCountTests = true;
        private bool _generateAttributeCountTests = true;
        private bool _generateColumnCountTests = true;
        private bool _generateColumnMemberTests = true;
        private bool _generateAttributeMemberTests = true;
        private bool _limitAttributeGeneration = true;
        /// <summary>
        /// Cap used when LimitAttributeGeneration is on; it starts at 3 and the setter applies no
        /// range check.
        /// </summary>
        private int _maximumAttributesToGenerate = 3;

        public SsasTestSuiteWizardControlViewModel(
            IDispatcher dispatcher,
            IExtendedDialogProvider dialogProvider,
            ITestSuite targetSuite,
            ITestGroup targetGroup,
            ITest targetTest)
            :
                base(dispatcher, dialogProvider, targetSuite, targetGroup, targetTest)
        {
            // Both collections must exist before anything sets ServerName, because that setter
            // clears Databases.
            Databases = new ObservableCollection<string>();
            RootItems = new ObservableCollection<SsasItem>();

            this.RegisterForwardValidator(SsasTestSuiteWizardStep.SpecifyServerAndDatabase, ValidateServerAndDatabase);

            // Starts as an empty Information message.
            RootMessageNode = new ActivityMessageNode(string.Empty, GarbeNix.Common.Messages.StatusMessageType.Information);

            this.RegisterForwardValidator(SsasTestSuiteWizardStep.SelectItems, ValidateSelectedItems);
            this.RegisterForwardValidator(SsasTestSuiteWizardStep.SpecifyOptions, ValidateOptions);

            // Runs once so the label starts as Strings.Attributes, because the flag is still
            // false; the handler subscribed next keeps it current afterwards.
            UpdateCheckBoxVisibility();
            PropertyChanged += OnPropertyChanged;
        }

        /// <summary>
        /// Listens to the view model's own change notifications; only IsDatabaseTabular1200
        /// triggers work. That property is set inside ValidateServerTask, so the label refresh runs
        /// on that background thread too.
        /// </summary>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs property)
        {
            switch (property.PropertyName)
            {
                case nameof(IsDatabaseTabular1200):
                    UpdateCheckBoxVisibility();
                    break;
            }
        }

        /// <summary>
        /// Forward validator for the options step; it raises onComplete only if at least one test
        /// kind is enabled.
        /// </summary>
        private void ValidateOptions(
            Action onComplete)
        {
            // Every test kind flag is checked. With all of them off the wizard stays on the
            // options step.
            if (!GenerateAttributeCountTests && !GenerateAttributeMemberTests && !GenerateMeasureTests &&
                !GenerateTableRowCountTests && !GenerateColumnCountTests && !GenerateColumnMemberTests)
            {
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_ValidateOptions_No_test_types_selected, Strings.SsasTestSuiteWizardControlViewModel_ValidateOptions_Please_select_at_least_one_test_type_for_which_to_generate_tests);
                return;
            }

            onComplete.Raise();
        }

        private void ValidateSelectedItems(Action onComplete)
        {
            // Flatten walks every level below the database node, so a selected item anywhere
            // counts. Cube and table items are created with IsSelected true, so this error appears
            // only once the user has cleared all of them.
            if (RootItems.SelectMany(x => x.Flatten(i => i.Children)).None(x => x.IsSelected))
            {
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_ValidateSelectedItems_No_testable_items_selected, Strings.SsasTestSuiteWizardControlViewModel_ValidateSelectedItems_Please_select_at_least_one_cube_for_which_to_generate_tests);
                return;
            }

            onComplete.Raise();
        }

        /// <summary>
        /// Database object found by ValidateServerTask; the deferred loaders for the item tree read
        /// it when they run.
        /// </summary>
        public ICarbonObject Root
        {
            get;
            internal set;
        }

        /// <summary>
        /// For the current inputs, validates if the server and database are valid.
        /// </summary>
        internal void ValidateServerAndDatabase(
            Action onComplete)
        {
            // Checks the raw ServerName, so a name made only of parameters passes here even if it
            // later expands to nothing.
            if (string.IsNullOrWhiteSpace(ServerName))
            {
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_LoadDatabases_No_server_selected, Strings.SsasTestSuiteWizardControlViewModel_ValidateServerAndDatabase_Please_enter_a_server_name_then_select_a_database);
                return;
            }

            if (string.IsNullOrWhiteSpace(DatabaseName))
            {
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_ValidateServerAndDatabase_No_database_selected, Strings.SsasTestSuiteWizardControlViewModel_ValidateServerAndDatabase_Please_select_a_database);
                return;
            }

            // Cleared in ValidateServerTask's finally block, whether validation succeeds or fails.
            IsBusy = true;

            // Returns at once; onComplete is raised later from the background task, and only on
            // success.
            Task.Factory.StartNew(() => { ValidateServerTask(onComplete); });
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled.")]
        private void ValidateServerTask(Action onComplete)
        {
            try
            {
                // Uses the expanded names. The database name is wrapped by
                // GetEncapsulatedObjectName before it is appended to "/Databases/" to form the
                // lookup path.
                Root = SsasProviderHelper.CreateObjectReader(EffectiveServerName, EffectiveDatabaseName, true).ReadObjects()
                    .GetObjectByPath("/Databases/" + ObjectPathResolver.GetEncapsulatedObjectName(EffectiveDatabaseName));

                // True only for a tabular database that is not pre-1200. A multidimensional
                // database, or a tabular one at an older level, yields false and falls to the
                // cubes branch.
                IsDatabaseTabular1200 =
                    SsasProviderHelper.IsDatabaseTabular(Root) &&
                    !SsasProviderHelper.IsDatabasePre1200(Root);

                // The child loader is a closure over this object, so Root and
                // IsDatabaseTabular1200 are read when the children are loaded, not now.
                var item = new SsasItem(
                    Root.ObjectName,
                    () => LoadIntermediateNodes(Root, IsDatabaseTabular1200),
                    SsasItemType.Database);

                // RootItems is bound to the view, so it is replaced on the dispatcher; clearing
                // first drops the tree from any earlier validation.
                Dispatch(() =>
                {
                    RootItems.Clear();
                    RootItems.Add(item);
                });

                // Not reached if reading or the lookup throws, so the wizard then stays on this
                // step.
                onComplete.Raise();
            }
            catch (Exception exc)
            {
                // The dialog is raised through the dispatcher because this catch block runs on the
                // background thread.
                Dispatch(() => DialogProvider.ShowException(exc, Strings.SsasTestSuiteWizardControlViewModel_ValidateServerAndDatabase_loading_items, true, typeof(SsasTestSuiteWizardControlViewModel).Assembly));
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Iterator that yields exactly one intermediate node, Tables or Cubes. It runs only when
        /// enumerated, which defers the server reads until the children are needed.
        /// </summary>
        private static IEnumerable<SsasItem> LoadIntermediateNodes(ICarbonObject root, bool isDatabaseTabular1200)
        {
            yield return isDatabaseTabular1200
                ? new SsasItem(Strings.SsasTestSuiteWizardControlViewModel_LoadIntermediateNodes_Tables, () => LoadTables(root), SsasItemType.IntermediateNode)
                : new SsasItem(Strings.SsasTestSuiteWizardControlViewModel_LoadIntermediateNodes_Cubes, () => LoadCubes(root), SsasItemType.IntermediateNode);
        }

        private static IEnumerable<SsasItem> LoadCubes(ICarbonObject database)
        {
            // Computed once per load and passed to every item created below.
            var isPre1200Compatibility = SsasProviderHelper.IsDatabasePre1200(database);

            // Cube items get a null loader, so they have no child loader, and they start selected
            // and selectable.
            return ObjectPathResolver.FindObjectsByPath(database, "Cubes/")
                .Select(x => new SsasItem(x, null, SsasItemType.Cube, isPre1200Compatibility) { IsSelected = true, IsSelectable = true });
        }

        private static IEnumerable<SsasItem> LoadTables(ICarbonObject database)
        {
            var isPre1200Compatibility = SsasProviderHelper.IsDatabasePre1200(database);

            // Same as LoadCubes, but it lists tables and creates Table items.
            return ObjectPathResolver.FindObjectsByPath(database, "Tables/")
                .Select(x => new SsasItem(x, null, SsasItemType.Table, isPre1200Compatibility) { IsSelected = true, IsSelectable = true });
        }

        /// <summary>
        /// Sets label text rather than visibility: Columns for tabular 1200 databases, Attributes
        /// otherwise.
        /// </summary>
        internal void UpdateCheckBoxVisibility()
        {
            LimitAttributeGenerationText = IsDatabaseTabular1200
                ? Strings.Columns
                : Strings.Attributes;
        }

        public ObservableCollection<string> Databases
        {
            get;
        }

        public ObservableCollection<SsasItem> RootItems
        {
            get;
        }

        /// <summary>
        /// Creates a new provider on every access, and yields null when there is no target suite.
        /// </summary>
        private IParameterProvider ParameterProvider => TargetSuite?.CreateParameterProvider(TargetTest);

        /// <summary>
        /// Falls back to the raw name when there is no provider or when expansion returns null.
        /// </summary>
        private string EffectiveServerName => ParameterProvider?.ExpandParametersAndEnvironmentVariables(ServerName) ?? ServerName;

        public string ServerName
        {
            get { return _serverName; }
            set
            {
                if (_serverName == value)
                {
                    return;
                }

                _serverName = value;
                // A new server invalidates the loaded list and the chosen database. Setting
                // DatabaseName to null raises its own change before ServerName's.
                DatabasesLoaded = false;
                DatabaseName = null;
                Databases.Clear();

                RaisePropertyChanged(nameof(ServerName));
            }
        }

        /// <summary>
        /// Same expansion and fallback as EffectiveServerName, applied to the database name.
        /// </summary>
        private string EffectiveDatabaseName => ParameterProvider?.ExpandParametersAndEnvironmentVariables(DatabaseName) ?? DatabaseName;

        public string DatabaseName
        {
            get { return _databaseName; }
            set
            {
                if (_databaseName == value)
                {
                    return;
                }

                _databaseName = value;

                RaisePropertyChanged(nameof(DatabaseName));
            }
        }

        /// <summary>
        /// Set true only after AddDatabases succeeds, and reset whenever ServerName changes.
        /// </summary>
        public bool DatabasesLoaded
        {
            get;
            private set;
        }

        public bool DatabasesLoading
        {
            get { return _databasesLoading; }
            set
            {
                if (_databasesLoading == value)
                {
                    return;
                }

                _databasesLoading = value;
                RaisePropertyChanged(nameof(DatabasesLoading));
            }
        }

        /// <summary>
        /// Unlike ValidateServerAndDatabase, this check uses the expanded name, so a parameter that
        /// expands to blank is rejected here.
        /// </summary>
        public void LoadDatabases(Action onComplete)
        {
            if (string.IsNullOrWhiteSpace(EffectiveServerName))
            {
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_LoadDatabases_No_server_selected, Strings.SsasTestSuiteWizardControlViewModel_LoadDatabases_Please_enter_a_server_name_before_selecting_a_database);
                return;
            }

            Databases.Clear();
            DatabasesLoading = true;

            // The query runs on the default scheduler. The continuation targets the
            // synchronization context captured at this call, so LoadDatabases must be called from
            // the UI thread, and Databases is filled on that thread.
            Task<IEnumerable<string>>.Factory
              .StartNew(() => LoadDatabases(EffectiveServerName))
              .ContinueWith(x => AddDatabases(x, onComplete), TaskScheduler.FromCurrentSynchronizationContext());
        }

        private static IEnumerable<string> LoadDatabases(string serverName)
        {
            // ToList materializes the names inside the background task, so the server read is not
            // deferred until the UI thread enumerates the result.
            return ObjectPathResolver.FindObjectsByPath(SsasProviderHelper.CreateObjectReader(serverName, null, false).ReadObjects(), "/Databases/")
                .Select(x => x.ObjectName)
                .ToList();
        }

        private void AddDatabases(Task<IEnumerable<string>> task, Action onComplete)
        {
            try
            {
                // Reading Result on a faulted task rethrows its failure as an AggregateException,
                // which is caught below.
                task.Result.Each(Databases.Add);
                DatabasesLoaded = true;

                onComplete.Raise();
            }
            catch (AggregateException e)
            {
                // Joins the inner messages with newlines; for inner messages "A" and "B" the
                // detail text is "A", a newline, then "B". onComplete is not raised on this path.
                DialogProvider.ShowError(Strings.SsasTestSuiteWizardControlViewModel_AddChildItems_Could_not_load_databases, e.InnerExceptions.Select(x => x.Message).Aggregate((x, y) => x + Environment.NewLine + y));
            }
            finally
            {
                // Runs on both paths, so the loading indicator always clears.
                DatabasesLoading = false;
            }
        }

        /// <summary>
        /// Progress updates are accepted but ignored.
        /// </summary>
        public void OnProgressUpdated(int percentComplete)
        {
        }

        public ActivityMessageNode RootMessageNode
        {
            get;
        }

        /// <summary>
        /// Written from ValidateServerTask's background thread, so its change notification and the
        /// label refresh it triggers are raised there.
        /// </summary>
        public bool IsDatabaseTabular1200
        {
            get { return _isDatabaseTabular1200; }
            set
            {
                if (_isDatabaseTabular1200 == value)
                {
                    return;
                }

                _isDatabaseTabular1200 = value;
                RaisePropertyChanged(nameof(IsDatabaseTabular1200));
            }
        }

        public string LimitAttributeGenerationText
        {
            get { return _limitAttributeGenerationTextText; }
            set
            {
                if (_limitAttributeGenerationTextText == value)
                {
                    return;
                }

                _limitAttributeGenerationTextText = value;
                RaisePropertyChanged(nameof(LimitAttributeGenerationText));
            }
        }

        public bool GenerateMeasureTests
        {
            get { return _generateMeasureTests; }
            set
            {
                if (_generateMeasureTests == value)
                {
                    return;
                }

                _generateMeasureTests = value;
                RaisePropertyChanged(nameof(GenerateMeasureTests));
            }
        }

        public bool GenerateTableRowCountTests
        {
            get { return _generateTableRowCountTests; }
            set
            {
                if (_generateTableRowCountTests == value)
                {
                    return;
                }

                _generateTableRowCountTests = value;
                RaisePropertyChanged(nameof(GenerateTableRowCountTests));
            }
        }

        public bool GenerateAttributeCountTests
        {
            get { return _generateAttributeCountTests; }
            set
            {
                if (_generateAttributeCountTests == value)
                {
                    return;
                }

                _generateAttributeCountTests = value;
                RaisePropertyChanged(nameof(GenerateAttributeCountTests));
            }
        }

        public bool GenerateColumnCountTests
        {
            get { return _generateColumnCountTests; }
            set
            {
                if (_generateColumnCountTests == value)
                {
                    return;
                }

                _generateColumnCountTests = value;
                RaisePropertyChanged(nameof(GenerateColumnCountTests));
            }
        }

        public bool GenerateColumnMemberTests
        {
            get { return _generateColumnMemberTests; }
            set
            {
                if (_generateColumnMemberTests == value)
                {
                    return;
                }

                _generateColumnMemberTests = value;
                RaisePropertyChanged(nameof(GenerateColumnMemberTests));
            }
        }

        public bool GenerateAttributeMemberTests
        {
            get { return _generateAttributeMemberTests; }
            set
            {
                if (_generateAttributeMemberTests == value)
                {
                    return;
                }

                _generateAttributeMemberTests = value;
                RaisePropertyChanged(nameof(GenerateAttributeMemberTests));
            }
        }

        /// <summary>
        /// When on, generation is limited to MaximumAttributesToGenerate; the label for this option
        /// is LimitAttributeGenerationText.
        /// </summary>
        public bool LimitAttributeGeneration
        {
            get { return _limitAttributeGeneration; }
            set
            {
                if (_limitAttributeGeneration == value)
                {
                    return;
                }

                _limitAttributeGeneration = value;
                RaisePropertyChanged(nameof(LimitAttributeGeneration));
            }
        }

        public int MaximumAttributesToGenerate
        {
            get { return _maximumAttributesToGenerate; }
            set
            {
                if (_maximumAttributesToGenerate == value)
                {
                    return;
                }

                _maximumAttributesToGenerate = value;
                RaisePropertyChanged(nameof(MaximumAttributesToGenerate));
            }
        }
    }
}
