/*
 * A WPF view model that drives the designer for a single LegiTest test suite, backed by MVVM Light
 * commands and messenger. Selecting a tree item fans out to several pieces of state: the selected
 * group and test, the asset list, the execution track steps, the labels and the quick fixes. Edits
 * made to the bound collections Assets and ExecutionTrackItems are mirrored back into the suite
 * model by collection-changed handlers. The flags _isModifyingAssets, _isSettingTestSuite and
 * _isModifyingExecutionTracksCollection stop that mirroring while the view model itself is
 * refilling those collections. Server validation, annotation type sync and coverage report loading
 * run on background tasks and marshal their results back through the dispatcher. Setting
 * IsAvailable to true registers the messenger handlers that add steps, assertions, assets and
 * wizards to whichever area is selected.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.DocxPressConnector.Helper;
using GarbeNix.DocxPressConnector.TransferObjects;
using GarbeNix.DocxPressConnector.Views;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.HostIntegration;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Refactoring;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.Models;
using GarbeNix.LegiTest.VsExtension.Views;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
	/// <summary>
	/// Is base view model for the test suite designer, necessarily complex
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is base view model for the test suite designer, necessarily complex")]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class TestSuiteDesignerViewModel : AlsavioViewModelBase
	{
		private readonly IExtendedDialogProvider _dialogProvider;
		private readonly IDispatcher _dispatcherWrapper;
		private const string IsAvailablePropertyName = "IsAvailable";
		private const string TestSuitePropertyName = "TestSuite";
		private const string SelectedAreaPropertyName = "SelectedArea";
		private const string SelectedTestPropertyName = "SelectedTest";
		private const string SelectedTestGroupPropertyName = "SelectedTestGroup";
		private const string ExecutionTrackIndexDescriptionPropertyName = "ExecutionTrackIndexDescription";
		private const string SelectedTreeItemPropertyName = "SelectedTreeItem";
		private const string SelectedTreeItemTextPropertyName = "SelectedTreeItemText";
		private const string IsGeneratedCodeOutOfDatePropertyName = "IsGeneratedCodeOutOfDate";
		private const string SelectedTestAssetTypePropertyName = "SelectedTestAssetType";
		private const string AllTestAssetsFilteredPropertyName = "AllTestAssetsFiltered";
		private const string AssetsTextPropertyName = "AssetsText";
		private const string AssetsEmptyTextPropertyName = "AssetsEmptyText";
		private const string SelectedCustomKeyPropertyName = "SelectedCustomKey";
		private const string SelectedParameterPropertyName = "SelectedParameter";
		private const string SelectedParameterMappingPropertyName = "SelectedParameterMapping";
		private const string SelectedParameterMappingParameterPropertyName = "SelectedParameterMappingParameter";
		private const string SelectedAnnotationTreeItemPropertyName = "SelectedAnnotationTreeItem";
		private const string SelectedAnnotationPropertyName = "SelectedAnnotation";
		private const string SelectedCoverageTreeItemPropertyName = "SelectedCoverageTreeItem";
		private const string SelectedCoverageTargetPropertyName = "SelectedCoverageTarget";
		private const string CurrentCoverageReportPropertyName = "CurrentCoverageReport";
		/// <summary>
		/// True while SynchronizeTestSuiteItems resets selection for a new suite; both asset
		/// mirroring handlers return early while it is set.
		/// </summary>
		private bool _isSettingTestSuite;
		/// <summary>
		/// Set while ExecutionTrackItems is cleared and refilled from the model, so
		/// ExecutionTrackItemsOnCollectionChanged does not write those same steps back into the
		/// track.
		/// </summary>
		private bool _isModifyingExecutionTracksCollection;
		/// <summary>
		/// The API client is created lazily by CreateApiClient. It is reused while the suite's
		/// effective server URL matches _cachedApiClientUrl, and dropped by ChangeServerCredentials
		/// or a non-quiet validation.
		/// </summary>
		private ILegiTestApiClient _cachedApiClient;
		/// <summary>
		/// Set only after a client passes VerifyConnectivity. A client that fails keeps a
		/// mismatching URL here, so the next CreateApiClient call builds a fresh one.
		/// </summary>
		private string _cachedApiClientUrl;

		/// <summary>Constructor for the designer.</summary>
		/// <param name="dialogProvider">An <see cref="IDialogProvider"/> used to manage message boxes and dialogs.</param>
		/// <param name="dispatcherWrapper">A <see cref="IDispatcher"/> implementation to permit cross-thread marshalled calls.</param>
		/// <exception cref="ArgumentNullException"><paramref name="dialogProvider"/> is <see langword="null"/>;
		/// -or-<paramref name="dispatcherWrapper"/> is <see langword="null"/>.</exception>
		public TestSuiteDesignerViewModel(IExtendedDialogProvider dialogProvider, IDispatcher dispatcherWrapper)
		{
			if (dialogProvider == null)
			{
				throw new ArgumentNullException("dialogProvider");
			}

			if (dispatcherWrapper == null)
			{
				throw new ArgumentNullException("dispatcherWrapper");
			}

			// Both dependencies are stored before CreateCommands and CreateCollections run.
			// Command predicates and wizard callbacks close over this instance and only read state
			// later, when they are invoked.
			_dialogProvider = dialogProvider;
			_dispatcherWrapper = dispatcherWrapper;
			CreateCommands();
			CreateCollections();

			// The filter must be attached after CreateCollections creates the default view over
			// Assets. With the "All" entry selected, FilterAsset passes every asset.
			AssetsView.Filter = FilterAsset;

			// This assigns the backing field directly rather than the setter, then refreshes once.
			// At this point AvailableTestAssetTypes holds only the "All" entry with Guid.Empty.
			_selectedTestAssetType = AvailableTestAssetTypes.First();
			AssetsView.Refresh();
			// Handlers are attached last, so setting up the collections does not push anything
			// into a (still absent) test suite.
			AssetsView.CollectionChanged += AssetsViewOnCollectionChanged;

			ExecutionTrackItems.CollectionChanged += ExecutionTrackItemsOnCollectionChanged;
			Assets.CollectionChanged += AssetsOnCollectionChanged;
		}

		[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Not complex")]
		private void CreateCollections()
		{
			Assets = new ObservableCollection<ITestAsset>();
			// The tree roots begin with four supplemental nodes. The TestSuite setter appends the
			// suite itself and removes it again when a different suite is set.
			TestSuites = new ObservableCollection<object>
			{
				new ParametersNode(),
				new ServerIntegrationNode(),
				new SystemCoverageNode(),
				new AnnotationTypesNode()
			};
			AssetsView = CollectionViewSource.GetDefaultView(Assets);
			AvailableTestAssetTypes = new ObservableCollection<AssetFilterEntry> { new AssetFilterEntry("All", Guid.Empty) };
			TestSuiteTreeViewContextMenuItems = new ObservableCollection<MenuItem>();
			// Lists every value of the TestFrameworkType enum for binding.
			AvailableTestFrameworkTypes = new ObservableCollection<TestFrameworkType>(Enum.GetValues(typeof(TestFrameworkType)).OfType<TestFrameworkType>());
			ExecutionTrackItems = new ObservableCollection<ITestStepAction>();
			EnableableTestObjectTypes = new ObservableCollection<TestObjectType> { TestObjectType.TestGroup, TestObjectType.Test };
			ExceptionableTestObjectTypes = new ObservableCollection<TestObjectType> { TestObjectType.Action, TestObjectType.Assert };
			QuickFixGroups = new ObservableCollection<IQuickFixGroup>();
			AvailableCoverageReports = new ObservableCollection<CoverageReportWrapper>();
			CurrentCoverageReportItems = new ObservableCollection<CalculatedCoverageReportItemWrapper>();
			TestGroupWizards = new List<WizardFactoryContainer>();
			TestWizards = new List<WizardFactoryContainer>();

			// A "Blank" entry heads both wizard lists. The wizard entries gathered below are
			// appended after it in name order, so Blank always stays first.
			TestGroupWizards.Add(new WizardFactoryContainer(Resources.TestSuiteDesignerViewModel_TestSuiteDesignerViewModel_Blank, OnNewTestGroup));
			TestWizards.Add(new WizardFactoryContainer(Resources.TestSuiteDesignerViewModel_TestSuiteDesignerViewModel_Blank, OnNewTest));

			var groupWizards = new List<WizardFactoryContainer>();
			var testWizards = new List<WizardFactoryContainer>();

			foreach (var wizard in ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestSuiteModifier()))
			{
				// Each lambda captures its own local copy of the loop wizard, so every menu entry
				// runs the wizard it was created for.
				var wizardLocal = wizard;
				groupWizards.Add(new WizardFactoryContainer(wizardLocal, () => HandleTestGroupWizard(wizardLocal)));
			}

			// Wizards that modify a test group appear twice. In the test list they act on the
			// effective selected group. In the group list they build a new group named after the
			// wizard and add it to the suite only if the wizard completes.
			foreach (var wizard in ElementManager.TestSuiteWizards.Where(x => x.WizardType.IsTestGroupModifier()))
			{
				var wizardLocal = wizard;
				testWizards.Add(new WizardFactoryContainer(wizardLocal, () => HandleTestWizard(wizardLocal)));
				groupWizards.Add(new WizardFactoryContainer(wizardLocal, () => HandleTestWizardWithImplicitGroup(wizardLocal)));
			}

			groupWizards.OrderBy(x => x.Name).Each(TestGroupWizards.Add);
			testWizards.OrderBy(x => x.Name).Each(TestWizards.Add);
		}

		private void CreateCommands()
		{
			// Predicates are evaluated only when the UI asks or when RaiseCanExecuteChanged is
			// called. The execution track commands are re-queried from OnExecutionTrackChanged.
			AddExecutionTrackCommand = new RelayCommand(OnAddExecutionTrack, () => !IsBusy && IsAvailable && SelectedTest != null);
			DeleteExecutionTrackCommand = new RelayCommand(OnDeleteExecutionTrack, CanDeleteExecutionTrack);
			DeleteStepCommand = new RelayCommand(DeleteStep);
			DeleteTreeItemsCommand = new RelayCommand<IEnumerable<object>>(OnDeleteItems, CanDeleteTreeItems);
			MoveDownCommand = new RelayCommand(MoveDown, CanMoveDown);
			MoveUpCommand = new RelayCommand(MoveUp, CanMoveUp);
			MoveToNextExecutionTrackCommand = new RelayCommand(OnMoveToNextExecutionTrack, CanMoveToNextExecutionTrack);
			MoveToPreviousExecutionTrackCommand = new RelayCommand(OnMoveToPreviousExecutionTrack, CanMoveToPreviousExecutionTrack);
			ImportCommand = new RelayCommand(OnImport, CanImport);
			RenameCommand = new RelayCommand(Rename);
			ParameterizeCommand = new RelayCommand(Parameterize);
			MoveAssetCommand = new RelayCommand(MoveAsset);
			FindAssetUsagesCommand = new RelayCommand(FindAssetUsages);
			RunAllTestsCommand = new RelayCommand(RunAllTests, CanRunAllTests);
			SelectAreaCommand = new RelayCommand<string>(OnSelectArea);
			SetIsAvailableCommand = new RelayCommand<bool>(OnSetIsAvailable, x => !IsBusy);
			ShowStepEditorCommand = new RelayCommand(ShowStepEditor);
			CancelLabelEditCommand = new RelayCommand(CancelLabelEdit);
			AddCustomKeyCommand = new RelayCommand(AddCustomKey);
			DeleteCustomKeyCommand = new RelayCommand(DeleteCustomKey, () => SelectedCustomKey != null);
			AddParameterCommand = new RelayCommand(AddParameter);
			DeleteParameterCommand = new RelayCommand(DeleteParameter, () => SelectedParameter != null);
			AddParameterMappingCommand = new RelayCommand(AddParameterMapping);
			DeleteParameterMappingCommand = new RelayCommand(DeleteParameterMapping, () => SelectedParameterMapping != null);
			// Validation is blocked while a check is in progress or while the suite has no
			// effective server URL.
			ValidateServerCommand = new RelayCommand(() => ValidateServer(false),
				() => !ValidatingServer && !string.IsNullOrWhiteSpace(_testSuite?.EffectiveServerUrl));
			// Changing credentials is offered only after a cached client exists and reports that
			// it requires authorization, which means a validation has already run.
			ChangeServerCredentialsCommand = new RelayCommand(ChangeServerCredentials,
				() => !ValidatingServer
					&& !string.IsNullOrWhiteSpace(_testSuite?.EffectiveServerUrl)
					&& _cachedApiClient != null
					&& _cachedApiClient.RequiresAuthorization);
			ShowToolboxCommand = new RelayCommand<MouseButtonEventArgs>(ShowToolbox);
			ShowExceptionPickerCommand = new RelayCommand(ShowExceptionPicker);
			FindSourcesCommand = new RelayCommand(FindElementSources);
			AddCoverageTargetCommand = new RelayCommand(AddCoverageTarget, () => SelectedCoverageTreeItem != null);
			DeleteCoverageTargetCommand = new RelayCommand(DeleteCoverageTarget, () => SelectedCoverageTarget != null);
			AddAnnotationCommand = new RelayCommand(AddAnnotation, () => SelectedAnnotationTreeItem != null);
			DeleteAnnotationCommand = new RelayCommand(DeleteAnnotation, () => SelectedAnnotation != null);
			AddAnnotationTypeCommand = new RelayCommand(AddAnnotationType);
			DeleteAnnotationTypeCommand = new RelayCommand(DeleteAnnotationType, () => CanEditSelectedAnnotationType);
			SyncAnnotationTypesCommand = new RelayCommand(SyncAnnotationTypes);
			ReloadCoverageReportsCommand = new RelayCommand(ReloadCoverageReports);
			BackToCoverageReportsCommand = new RelayCommand(BackToCoverageReports);
			IncreaseMaxDegreeOfParallelismCommand = new RelayCommand(IncreaseMaxDegreeOfParallelism);
		}

		private bool CanDeleteExecutionTrack()
		{
			// Requiring more than one track means the delete command can never remove a test's
			// last execution track.
			return !IsBusy && IsAvailable && SelectedTest != null && SelectedTest.ExecutionTracks.Count > 1;
		}

		private bool CanDeleteTreeItems(IEnumerable<object> items)
		{
			// Enabled when at least one of the passed tree items is a test or a test group. Other
			// items in a mixed selection are ignored by OnDeleteItems unless they are ITestObject.
			return !IsBusy && IsAvailable && items != null && items.Any(o => o is ITest || o is ITestGroup);
		}

		private bool CanImport()
		{
			// Import targets only the suite node or a group node.
			return !IsBusy && IsAvailable && TestSuite != null && (SelectedTreeItem is ITestSuite || SelectedTreeItem is ITestGroup);
		}

		private bool CanMoveToPreviousExecutionTrack()
		{
			return !IsBusy && IsAvailable && SelectedTest != null && SelectedTest.ExecutionTracks.Count > 1;
		}

		private bool CanMoveToNextExecutionTrack()
		{
			return !IsBusy && IsAvailable && SelectedTest != null && SelectedTest.ExecutionTracks.Count > 1;
		}

		private bool CanRunAllTests()
		{
			// True when at least one group has a non-empty list of tests, or of group or test
			// initialization or teardown steps. A null list counts as empty.
			return TestSuite != null
				&& TestSuite.TestGroups.Any()
				&& TestSuite.TestGroups.Any(x =>
					(x.TestInitializationSteps != null && x.TestInitializationSteps.Any())
					|| (x.TestTeardownSteps != null && x.TestTeardownSteps.Any())
					|| (x.Tests != null && x.Tests.Any())
					|| (x.GroupInitializationSteps != null && x.GroupInitializationSteps.Any())
					|| (x.GroupTeardownSteps != null && x.GroupTeardownSteps.Any()));
		}

		private void IncreaseMaxDegreeOfParallelism()
		{
			if (SelectedTest == null) { return; }
			// The increment goes to the model first. Assigning the mirror property afterwards
			// triggers OnMaxDegreeOfParallelismChanged, which writes the same value back to the
			// test.
			SelectedTest.MaxDegreeOfParallelism++;
			MaxDegreeOfParallelism = SelectedTest.MaxDegreeOfParallelism;
		}

		/// <summary>Gets a collection of wizards that handle the creation of test groups and also operate at the test suite level.</summary>
		public IList<WizardFactoryContainer> TestWizards { get; private set; }

		/// <summary>Gets a collection of wizards that handle the creation of tests and also operate at the test suite and test group levels.</summary>
		public IList<WizardFactoryContainer> TestGroupWizards { get; private set; }

		/// <summary>Gets a collection of test object types that can be disabled.</summary>
		public ObservableCollection<TestObjectType> EnableableTestObjectTypes { get; private set; }

		/// <summary>Gets a collection of test object types that can have an error configuration.</summary>
		public ObservableCollection<TestObjectType> ExceptionableTestObjectTypes { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the addition of execution tracks.</summary>
		public RelayCommand AddExecutionTrackCommand { get; private set; }

		private bool _allTestAssetsFiltered;

		/// <summary>
		/// True when there are assets but the current type filter hides all of them. The view can
		/// then tell a filtered list apart from one that is really empty.
		/// </summary>
		public bool AllTestAssetsFiltered
		{
			get { return _allTestAssetsFiltered; }
			set
			{
				if (_allTestAssetsFiltered == value) return;
				_allTestAssetsFiltered = value;
				RaisePropertyChanged(AllTestAssetsFilteredPropertyName);
			}
		}

		/// <summary>Gets a collection of the assets defined in the currently selected <see cref="SelectedTreeItem"/>.</summary>
		public ObservableCollection<ITestAsset> Assets { get; private set; }

		/// <summary>Gets a <see cref="ICollectionView"/> of the <see cref="Assets"/> collection.</summary>
		public ICollectionView AssetsView { get; private set; }

		/// <summary>Gets the available test asset types.</summary>
		public ObservableCollection<AssetFilterEntry> AvailableTestAssetTypes { get; private set; }

		/// <summary>Gets a collection of the available test framework types.</summary>
		public ObservableCollection<TestFrameworkType> AvailableTestFrameworkTypes { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the deletion of execution tracks.</summary>
		public RelayCommand DeleteExecutionTrackCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the deletion of test steps or assertions.</summary>
		public RelayCommand DeleteStepCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the deletion of test, test groups, tree items.</summary>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Reviewed")]
		public RelayCommand<IEnumerable<object>> DeleteTreeItemsCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the validation of the test suite <see cref="ITestSuite.ServerUrl"/> setting.</summary>
		public RelayCommand ValidateServerCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the changing of the test suite HTTP-Basic Authentication credentials.</summary>
		public RelayCommand ChangeServerCredentialsCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the showing of the exception picker dialog.</summary>
		public RelayCommand ShowExceptionPickerCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the showing of the test element sources window.</summary>
		public RelayCommand FindSourcesCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the creation of a coverage target.</summary>
		public RelayCommand AddCoverageTargetCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the removal of the selected coverage target.</summary>
		public RelayCommand DeleteCoverageTargetCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the creation of a new annotation.</summary>
		public RelayCommand AddAnnotationCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the removal of the selected annotation.</summary>
		public RelayCommand DeleteAnnotationCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the creation of a new annotation type.</summary>
		public RelayCommand AddAnnotationTypeCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the removal of the selected annotation type.</summary>
		public RelayCommand DeleteAnnotationTypeCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the synchronization of annotation types with the server.</summary>
		public RelayCommand SyncAnnotationTypesCommand { get; private set; }

		private void ChangeServerCredentials()
		{
			// Stored credentials are cleared for this suite's UniqueId, or Guid.Empty when no
			// suite is set. The cached client is then discarded, so the non-quiet validation that
			// follows builds a new client and can prompt again.
			_cachedApiClient?.ClearAuthorizationCredentials(_testSuite?.UniqueId ?? Guid.Empty);
			_cachedApiClient = null;

			ValidateServer(false);
		}

		/// <summary>
		/// This function traps and considers all exceptions non-fatal
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Uri", Justification = "Is the way to check URI format")]
		private void ValidateServer(bool quiet)
		{
			// The raw ServerUrl is what gets checked and normalized here. The commands, by
			// contrast, test EffectiveServerUrl.
			var serverUrl = _testSuite?.ServerUrl;

			if (string.IsNullOrEmpty(serverUrl))
			{
				if (!quiet) _dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_ValidateServer_No_server_URL_entered_, Resources.TestSuiteDesignerViewModel_ValidateServer_Please_enter_the_URL_for_the_LegiTest_Server_to_send_results_and_runtime_information_to_);
				return;
			}

			if (!serverUrl.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
				&& !serverUrl.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
			{
				serverUrl = _testSuite.ServerUrl = "http://" + serverUrl;
			}

			try
			{
				// Constructing a Uri serves only to parse the string. A UriFormatException ends
				// validation here, with an error dialog unless quiet.
				new Uri(serverUrl);
			}
			catch (UriFormatException exc)
			{
				if (!quiet) _dialogProvider.ShowError(Strings.TestSuiteDesignerViewModel_ValidateServer_Invalid_server_URL_entered_, String.Format(CultureInfo.CurrentCulture, Strings.TestSuiteDesignerViewModel_ValidateServer_ValueCouldNotBeParsed, serverUrl, exc.Message));
				return;
			}

			// The status is reset and the busy flag raised before the task starts, so both server
			// commands become disabled until the task's finally block clears ValidatingServer on
			// the dispatcher.
			ServerValidationStatus = ServerValidationState.None;
			ValidatingServer = true;
			ValidateServerCommand.RaiseCanExecuteChanged();
			ChangeServerCredentialsCommand.RaiseCanExecuteChanged();
			Task.Factory.StartNew(() => ValidateServerTask(quiet));
		}

		private string _apiClientUserName;

		/// <summary>
		/// Shows the user name returned by a client that requires authorization, or a
		/// not-applicable text when it does not. Only CreateApiClient sets it, and only when it
		/// builds a client that reports IsOnline.
		/// </summary>
		public string ApiClientUserName
		{
			get
			{
				return _apiClientUserName;
			}
			set
			{
				if (_apiClientUserName == value) return;
				_apiClientUserName = value;
				RaisePropertyChanged(nameof(ApiClientUserName));
			}
		}

		/// <summary>
		/// Provides a lazily created and cached API client
		/// </summary>
		private ILegiTestApiClient CreateApiClient(bool quiet)
		{
			// A missing suite yields an empty URL, so the factory is still called with a string.
			var serverUrl = _testSuite?.EffectiveServerUrl ?? string.Empty;

			// The URL comparison ignores case. A URL change therefore rebuilds the client, while
			// differences only in letter case reuse it.
			if (_cachedApiClient == null || !string.Equals(serverUrl, _cachedApiClientUrl, StringComparison.OrdinalIgnoreCase))
			{
				// In quiet mode the factory receives no dispatcher. The suite's UniqueId, or
				// Guid.Empty, keys the client's stored credentials, matching the call in
				// ChangeServerCredentials.
				_cachedApiClient = ApiClientFactory.Create(serverUrl, true, quiet ? null : _dispatcherWrapper, _testSuite?.UniqueId ?? Guid.Empty);
				if (_cachedApiClient.VerifyConnectivity())
				{
					_cachedApiClientUrl = serverUrl;
				}

				if (_cachedApiClient.IsOnline)
				{
					ApiClientUserName = _cachedApiClient.RequiresAuthorization ? _cachedApiClient.UserName(_testSuite?.UniqueId ?? Guid.Empty) : Resources.TestSuiteDesignerViewModel_CreateApiClient_N_A;
				}
			}

			return _cachedApiClient;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		private void ValidateServerTask(bool quiet)
		{
			try
			{
				// A non-quiet check, such as the validate button or a credentials change, always
				// starts from a fresh client. A quiet check reuses the cached one when the URL
				// still matches.
				if (!quiet)
				{
					_cachedApiClient = null;
				}

				var api = CreateApiClient(quiet);

				bool success = api.VerifyConnectivity();
				bool authenticated = api.VerifyAuthorization();

				ConnectionTestResult connectivity;
				// The DOC xPress connection test runs only when the API reports support for those
				// services. Otherwise a failed result carrying an explanatory message is built,
				// and HostIntegratedSearchNotSupported is set so the view can show why search is
				// absent.
				if (api.SupportsDocxPressServices)
				{
					connectivity = ConnectionTester.TestConnection(_testSuite.ServerUrl);
					HostIntegratedSearchNotSupported = false;
				}
				else
				{
					connectivity = new ConnectionTestResult(new[] { Resources.TestSuiteDesignerViewModel_ValidateServerTask_DOC_xPress_Services_not_supported_by_this_api });
					HostIntegratedSearchNotSupported = true;
				}

				// Everything that touches dialogs, bound status and the search control is posted
				// to the dispatcher. The network calls above run on the task thread.
				_dispatcherWrapper.BeginInvoke(() =>
				{
					// The URL is read again on the dispatcher. If it was cleared while the check
					// ran, the status returns to None whatever the result.
					if (string.IsNullOrWhiteSpace(TestSuite?.EffectiveServerUrl))
					{
						ServerValidationStatus = ServerValidationState.None;
					}
					else if (success)
					{
						if (api.RequiresAuthorization)
						{
							// When authorization is required, Success needs both stored
							// credentials and a passing VerifyAuthorization. Connectivity alone
							// yields CredentialsRequired.
							ServerValidationStatus = api.HasAuthorizationCredentials && authenticated ? ServerValidationState.Success : ServerValidationState.CredentialsRequired;
						}
						else
						{
							ServerValidationStatus = ServerValidationState.Success;
						}
					}
					else
					{
						ServerValidationStatus = ServerValidationState.CannotConnect;
					}

					//We only want to show this error to users when they are in the middle of interacting with a DAW and
					//performing some action. Otherwise, we want to quietly be check the server in the background without alerting
					//a user that the server cannot be contacted.
					if (!quiet && !success)
						_dialogProvider.ShowError(Strings.TestSuiteDesignerViewModel_ValidateServer_Invalid_server_URL_entered_,
							Strings.TestSuiteDesignerViewModel_ValidateServerTask_The_URL_entered_could_not_be_verified_as_a_LegiTest_server_instance_);

					// A new search control with a fresh Guid replaces the old one only when the
					// connection test is valid. Otherwise it is set to null, which the
					// HostIntegratedSearchControl setter uses to unbind the previous control.
					HostIntegratedSearchControl = connectivity.IsValid ? new SearchControl(Guid.NewGuid(), connectivity.Configuration) : null;

				});
			}
			catch (Exception exc)
			{
				_dispatcherWrapper.BeginInvoke(() =>
				{
					// Any exception is shown only for non-quiet checks, and it always clears the
					// search control and the not-supported flag.
					if (!quiet) _dialogProvider.ShowException(exc, Resources.TestSuiteDesignerViewModel_ValidateServerTaskComplete_validating_server, true, GetType().Assembly);
					HostIntegratedSearchControl = null;
					HostIntegratedSearchNotSupported = false;
				});
			}
			finally
			{
				// Runs on success and failure alike, so the server commands are re-enabled no
				// matter how the check ended.
				_dispatcherWrapper.BeginInvoke(() =>
				{
					ValidatingServer = false;
					ValidateServerCommand.RaiseCanExecuteChanged();
					ChangeServerCredentialsCommand.RaiseCanExecuteChanged();
				});
			}
		}

		private const string ValidatingServerPropertyName = "ValidatingServer";
		private bool _validatingServer;

		public bool ValidatingServer
		{
			get { return _validatingServer; }

			set
			{
				if (_validatingServer == value) return;
				_validatingServer = value;
				RaisePropertyChanged(ValidatingServerPropertyName);
			}
		}

		private const string NewTestAvailablePropertyName = "NewTestAvailable";
		private bool _newTestAvailable;

		public bool NewTestAvailable
		{
			get { return _newTestAvailable; }

			set
			{
				if (_newTestAvailable == value) return;
				_newTestAvailable = value;
				RaisePropertyChanged(NewTestAvailablePropertyName);
			}
		}

		/// <summary>Gets or sets a backing variable indicating the state of validation for the current server Url.</summary>
		private ServerValidationState _serverValidationStatus;

		/// <summary>Gets or sets a value indicating the state of validation for the current server Url.</summary>
		public ServerValidationState ServerValidationStatus
		{
			get { return _serverValidationStatus; }

			set
			{
				if (_serverValidationStatus == value) return;
				_serverValidationStatus = value;
				RaisePropertyChanged("ServerValidationStatus");
			}
		}

		/// <summary>
		/// Starts at -1, meaning no test is selected. The setter keeps it within the selected
		/// test's track range.
		/// </summary>
		private int _executionTrackIndex = -1;

		/// <summary>
		/// Gets or set the zero-based index of the currently selected test execution track.
		/// </summary>
		public int ExecutionTrackIndex
		{
			get { return _executionTrackIndex; }
			set
			{
				// The value is clamped before comparison. With 3 tracks, 5 becomes 2 and -1
				// becomes 0. With 0 tracks, 0 becomes -1. With no selected test, any value becomes
				// -1.
				var indexValue = value;
				if (SelectedTest != null)
				{
					if (indexValue < 0)
					{
						indexValue = 0;
					}

					if (indexValue >= SelectedTest.ExecutionTracks.Count)
					{
						indexValue = SelectedTest.ExecutionTracks.Count - 1;
					}
				}
				else
				{
					indexValue = -1;
				}

				if (_executionTrackIndex == indexValue) return;
				_executionTrackIndex = indexValue;
				RaisePropertyChanged("ExecutionTrackIndex");
				// A real change reloads ExecutionTrackItems from the newly indexed track and
				// refreshes the track commands.
				OnExecutionTrackChanged();
			}
		}

		private string _executionTrackIndexDescription;

		/// <summary>
		/// Gets or sets the description of the currently selected execution track index.
		/// </summary>
		public string ExecutionTrackIndexDescription
		{
			get { return _executionTrackIndexDescription; }
			set
			{
				if (_executionTrackIndexDescription == value) return;
				_executionTrackIndexDescription = value;
				RaisePropertyChanged(ExecutionTrackIndexDescriptionPropertyName);
			}
		}

		/// <summary>
		/// Gets a collection of the test action steps defined in the currently selected <see cref="ExecutionTrackIndex"/>.
		/// </summary>
		public ObservableCollection<ITestStepAction> ExecutionTrackItems { get; private set; }

		private bool _isAvailable;

		/// <summary>
		/// Gets or sets a value indicating whether a test suite has been set and the designer is ready for user interaction.
		/// <para/>
		/// When <see langword="false"/>, the user interface for this view model should indicate to the user that it's not available
		/// for interaction. When <see langword="true"/>, it should be enabled for use.
		/// </summary>
		public bool IsAvailable
		{
			get { return _isAvailable; }

			set
			{
				if (_isAvailable == value) return;
				_isAvailable = value;
				// Going available rebuilds the asset type filter as "All" followed by every
				// registered asset type in name order, resets the filter to "All", and starts a
				// quiet server check.
				if (_isAvailable)
				{
					AvailableTestAssetTypes.Clear();
					AvailableTestAssetTypes.Add(new AssetFilterEntry("All", Guid.Empty));
					ElementManager.Assets
						.OrderBy(x => x.Name)
						.Each(x =>
						{
							AvailableTestAssetTypes.Add(new AssetFilterEntry(x.Name, x.UniqueTypeId));
						});
					SelectedTestAssetType = AvailableTestAssetTypes.First();

					ValidateServer(true);
				}
				else
				{
					// Going unavailable drops the search control; its setter clears the binding on
					// the old control.
					HostIntegratedSearchControl = null;
				}
				// Messenger registration follows availability, so only an available designer
				// receives add-item, add-wizard, add-element and active-designer requests.
				ToggleAddItemMessageInclusion();
				RaisePropertyChanged(IsAvailablePropertyName);
			}
		}

		private const string HostIntegratedSearchControlPropertyName = "HostIntegratedSearchControl";
		private SearchControl _hostIntegratedSearchControl;

		public SearchControl HostIntegratedSearchControl
		{
			get { return _hostIntegratedSearchControl; }
			set
			{
				// Reference equality is used so that reassigning the same control does not rebind
				// it.
				if (ReferenceEquals(_hostIntegratedSearchControl, value))
				{
					return;
				}

				if (_hostIntegratedSearchControl != null)
				{
					// The old control's one-way-to-source binding must be removed, or it would
					// keep writing its selection into SelectedSearchItem.
					BindingOperations.ClearBinding(_hostIntegratedSearchControl, SearchControl.SelectedItemProperty);
				}

				_hostIntegratedSearchControl = value;
				if (_hostIntegratedSearchControl != null)
				{
					_hostIntegratedSearchControl.ViewModel.ShowViewButtons = false;
					_hostIntegratedSearchControl.ViewModel.ShowSettingsControl = false;
					// Double-clicking a search result adds it as a coverage target, just as the
					// add command does, using SelectedSearchItem.
					_hostIntegratedSearchControl.ViewModel.OnItemDoubleClicked = AddCoverageTarget;

					// OneWayToSource pushes the control's selected item into SelectedSearchItem,
					// with this view model as the binding source. AddCoverageTarget reads that
					// value.
					var binding = new Binding(SelectedSearchItemPropertyName)
					{
						Source = this,
						Mode = BindingMode.OneWayToSource,
					};
					_hostIntegratedSearchControl.SetBinding(SearchControl.SelectedItemProperty, binding);
				}

				RaisePropertyChanged(HostIntegratedSearchControlPropertyName);
			}
		}

		private bool _hostIntegratedSearchNotSupported;

		public bool HostIntegratedSearchNotSupported
		{
			get { return _hostIntegratedSearchNotSupported; }
			set
			{
				if (_hostIntegratedSearchNotSupported == value) return;
				_hostIntegratedSearchNotSupported = value;
				RaisePropertyChanged("HostIntegratedSearchNotSupported");
			}
		}


		private const string SelectedSearchItemPropertyName = "SelectedSearchItem";
		private CarbonObjectSearchResultModel _selectedSearchItem;

		public CarbonObjectSearchResultModel SelectedSearchItem
		{
			get { return _selectedSearchItem; }
			set
			{
				if (ReferenceEquals(_selectedSearchItem, value)) return;
				_selectedSearchItem = value;
				RaisePropertyChanged(SelectedSearchItemPropertyName);
			}
		}

		private bool _isBusy;

		/// <summary>
		/// Gets or sets a value indicating whether the designer is currently busy and cannot respond to user interaction.
		/// <para/>
		/// In most cases, the UI for this view model should be disabled when <see langword="true"/>.
		/// </summary>
		public bool IsBusy
		{
			get { return _isBusy; }

			set
			{
				if (_isBusy == value) return;
				_isBusy = value;
				RaisePropertyChanged("IsBusy");
			}
		}

		private bool _isGeneratedCodeOutOfDate;

		/// <summary>
		/// Gets or sets a value indicating whether the current solution generated code is out of date.
		/// </summary>
		public bool IsGeneratedCodeOutOfDate
		{
			get { return _isGeneratedCodeOutOfDate; }

			set
			{
				if (_isGeneratedCodeOutOfDate == value) return;
				_isGeneratedCodeOutOfDate = value;
				RaisePropertyChanged(IsGeneratedCodeOutOfDatePropertyName);
			}
		}

		/// <summary><see cref="RelayCommand"/> used to handle the moving down of a test suite tree item.</summary>
		public RelayCommand MoveDownCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the moving up of a test suite tree item.</summary>
		public RelayCommand MoveUpCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the navigation to the next execution track of the current test.</summary>
		public RelayCommand MoveToNextExecutionTrackCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the navigation to the previous execution track of the current test.</summary>
		public RelayCommand MoveToPreviousExecutionTrackCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the handling of importing of elements into a test suite.</summary>
		public RelayCommand ImportCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle renaming tree items and assets.</summary>
		public RelayCommand RenameCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle parameterizing of strings.</summary>
		public RelayCommand ParameterizeCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle moving an asset.</summary>
		public RelayCommand MoveAssetCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle find asset usages.</summary>
		public RelayCommand FindAssetUsagesCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the running of all tests.</summary>
		public RelayCommand RunAllTestsCommand { get; private set; }

		#region Test Suite Level Work Area Operators

		/// <summary><see cref="RelayCommand"/> used to handle adding custom keys.</summary>
		public RelayCommand AddCustomKeyCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the deletion of custom keys.</summary>
		public RelayCommand DeleteCustomKeyCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle adding custom parameters.</summary>
		public RelayCommand AddParameterCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the deletion of parameters.</summary>
		public RelayCommand DeleteParameterCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handling the handling of adding parameter mappings.</summary>
		public RelayCommand AddParameterMappingCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle the handling of deleting parameter mappings.</summary>
		public RelayCommand DeleteParameterMappingCommand { get; private set; }

		#endregion

		/// <summary><see cref="RelayCommand"/> used to handle the selection of an area to populate the tree view hierarchy.</summary>
		public RelayCommand<string> SelectAreaCommand { get; private set; }

		private string _selectedArea;

		/// <summary>Gets or sets the name of the area being viewed.</summary>
		public string SelectedArea
		{
			get { return _selectedArea; }

			set
			{
				if (_selectedArea == value) return;
				_selectedArea = value;
				RaisePropertyChanged(SelectedAreaPropertyName);
				// Every area change is broadcast. The area string also decides which collection
				// the add and delete handlers act on.
				Messenger.Default.Send(new GroupSelectedChangedMessage(value));
			}
		}

		/// <summary>Gets or sets the selected item in the test suite tree.</summary>
		public IInstantiableComponent SelectedItem { get; set; }

		private ITest _selectedTest;

		/// <summary>
		/// Gets or sets the currently selected test in the tree view.
		/// </summary>
		public ITest SelectedTest
		{
			get { return _selectedTest; }
			set
			{
				if (_selectedTest == value) return;
				_selectedTest = value;
				// The tracks are prepared before the index reset: an empty test gets a first
				// track, and MaxDegreeOfParallelism is copied from it. OnExecutionTrackChanged is
				// called explicitly because the index may already be 0, in which case the setter
				// would return without reloading the steps.
				PopulateTestItemsWithSelectedTest(SelectedTest);
				RaisePropertyChanged(SelectedTestPropertyName);
				ExecutionTrackIndex = 0;
				OnExecutionTrackChanged();
			}
		}

		private AssetFilterEntry _selectedTestAssetType;

		/// <summary>
		/// Gets or sets the type of asset to display in the <see cref="Assets"/> collection.
		/// </summary>
		public AssetFilterEntry SelectedTestAssetType
		{
			get { return _selectedTestAssetType; }
			set
			{
				// Each actual change reruns FilterAsset over the view through Refresh.
				if (_selectedTestAssetType == value) return;
				_selectedTestAssetType = value;
				AssetsView.Refresh();
				RaisePropertyChanged(SelectedTestAssetTypePropertyName);
			}
		}

		private ITestGroup _selectedTestGroup;

		/// <summary>
		/// Gets or sets the currently selected group in the tree.
		/// </summary>
		public ITestGroup SelectedTestGroup
		{
			get { return _selectedTestGroup; }
			set
			{
				if (_selectedTestGroup == value) return;
				_selectedTestGroup = value;
				RaisePropertyChanged(SelectedTestGroupPropertyName);
			}
		}

		private object _selectedTreeItem;

		/// <summary>
		/// Gets or sets the currently selected item in the tree view, which might or might not be a <see cref="ITest">test</see> or <see cref="ITestGroup">test group</see>.
		/// </summary>
		public object SelectedTreeItem
		{
			get { return _selectedTreeItem; }
			set
			{
				// Order matters here. The handler on the old model collection is detached, and
				// Assets is cleared while _isModifyingAssets is set, so the clear is not mirrored
				// back as a deletion of the old item's assets.
				if (_selectedTreeItem == value) return;
				if (_currentTargetAssetCollection != null)
				{
					_currentTargetAssetCollection.CollectionChanged -= CurrentTargetAssetsChanged;
					_currentTargetAssetCollection = null;
				}
				_isModifyingAssets = true;
				Assets.Clear();
				// Parameters are re-sorted both when the parameters node is left and when it is
				// entered.
				if (_selectedTreeItem is ParametersNode || value is ParametersNode)
				{
					TestSuite?.Parameters.SortParameters();
				}
				_selectedTreeItem = value;
				SelectedAnnotationTreeItem = _selectedTreeItem as IAnnotationTarget;
				SelectedDataDrivenDataTarget = _selectedTreeItem as IDataDrivenDataTarget;
				var container = _selectedTreeItem as ITestAssetContainer;
				if (container != null)
				{
					_currentTargetAssetCollection = container.Assets;
					_currentTargetAssetCollection.CollectionChanged += CurrentTargetAssetsChanged;
					// The new item's assets are copied into Assets while the guard is still set,
					// so they are not added a second time to the model collection.
					_currentTargetAssetCollection.Each(Assets.Add);
				}
				else
				{
					_currentTargetAssetCollection = null;
				}
				_isModifyingAssets = false;
				RaisePropertyChanged(SelectedTreeItemPropertyName);
				// Labels are applied after the field is set, because ApplySelectedItemLabels reads
				// _selectedTreeItem and derives SelectedTest and SelectedTestGroup from it.
				ApplySelectedItemLabels();
				GatherQuickFixGroups();
				NewTestAvailable = SelectedTreeItem is ITest || SelectedTreeItem is ITestGroup;
				MoveUpCommand.RaiseCanExecuteChanged();
				MoveDownCommand.RaiseCanExecuteChanged();
				ImportCommand.RaiseCanExecuteChanged();
				RaisePropertyChanged(HostIntegratedSearchControlPropertyName);

				SelectedTreeItemChanged.Raise(this);
			}
		}

		/// <summary>
		/// Raised when the <see cref="SelectedTreeItem"/> has changed.
		/// </summary>
		public event EventHandler<EventArgs> SelectedTreeItemChanged;

		private void ApplySelectedItemLabels()
		{
			// Each kind of tree item sets the selection pair and the labels differently. A
			// supplemental node or the suite clears both selections. A group selects only itself.
			// A test selects itself and its owning group. Anything else clears both and shows the
			// no-selection texts. A supplemental node leaves the two asset texts unchanged.
			var supplemental = _selectedTreeItem as TestSuiteSupplementalNode;
			if (supplemental != null)
			{
				SelectedTestGroup = null;
				SelectedTest = null;
				SelectedTreeItemText = supplemental.GetDescription(_testSuite);
			}
			else
			{
				var testSuite = _selectedTreeItem as ITestSuite;
				if (testSuite != null)
				{
					SelectedTestGroup = null;
					SelectedTest = null;
					SelectedTreeItemText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Viewing_test_suite_level_elements_for___0__, testSuite.Name);
					AssetsText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Test_suite_level_assets_for_suite___0__, testSuite.Name);
					AssetsEmptyText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_There_are_no_assets_defined_for_suite___0__, testSuite.Name);
				}
				else
				{
					var testGroup = _selectedTreeItem as ITestGroup;
					if (testGroup != null)
					{
						SelectedTestGroup = testGroup;
						SelectedTest = null;
						SelectedTreeItemText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Viewing_group_level_elements_for_group___0__, testGroup.Name);
						AssetsText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Test_group_level_assets_for_group___0__, testGroup.Name);
						AssetsEmptyText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_There_are_no_assets_defined_for_group___0__, testGroup.Name);
					}
					else
					{
						var test = _selectedTreeItem as ITest;
						if (test != null)
						{
							// The test is assigned before its group. Setting it reloads the
							// execution track items for that test.
							SelectedTest = test;
							SelectedTestGroup = test.OwningGroup;
							SelectedTreeItemText = SelectedTestGroup != null
								? String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Viewing_test_level_elements_for_test___0___in_group___1__, test.Name, SelectedTestGroup.Name)
								: String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Viewing_test_level_elements_for_test___0__, test.Name);
							AssetsText = SelectedTestGroup != null
								? String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Test_level_assets_for_test___0___in_group___1__, test.Name, SelectedTestGroup.Name)
								: String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_Test_level_assets_for_test___0__, test.Name);
							AssetsEmptyText = SelectedTestGroup != null
								? String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_There_are_no_assets_defined_for_test___0___in_group___1__, test.Name, SelectedTestGroup.Name)
								: String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_There_are_no_assets_defined_for_test___0__, test.Name);
						}
						else
						{
							SelectedTestGroup = null;
							SelectedTest = null;
							SelectedTreeItemText = Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_No_item_selected;
							AssetsText = Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_No_item_selected;
							AssetsEmptyText = Resources.TestSuiteDesignerViewModel_ApplySelectedItemLabels_There_are_no_assets_defined_;
						}
					}
				}
			}
		}

		private string _assetsText;

		public string AssetsText
		{
			get { return _assetsText; }
			set
			{
				if (_assetsText == value) return;
				_assetsText = value;
				RaisePropertyChanged(AssetsTextPropertyName);
			}
		}

		private string _assetsEmptyText;

		public string AssetsEmptyText
		{
			get { return _assetsEmptyText; }
			set
			{
				if (_assetsEmptyText == value) return;
				_assetsEmptyText = value;
				RaisePropertyChanged(AssetsEmptyTextPropertyName);
			}
		}

		private string _selectedTreeItemText = Resources.NoItemSelected;

		/// <summary>
		/// Gets or sets the description of the currently selected tree item.
		/// </summary>
		public string SelectedTreeItemText
		{
			get { return _selectedTreeItemText; }
			set
			{
				if (_selectedTreeItemText == value) return;
				_selectedTreeItemText = value;
				RaisePropertyChanged(SelectedTreeItemTextPropertyName);
			}
		}

		/// <summary><see cref="RelayCommand"/> used to handle the toggling of the <see cref="IsAvailable"/> value.</summary>
		public RelayCommand<bool> SetIsAvailableCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle showing the step editor window.</summary>
		public RelayCommand ShowStepEditorCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> command used to cancel currently active tree view item label edit mode.</summary>
		public RelayCommand CancelLabelEditCommand { get; private set; }

		/// <summary><see cref="RelayCommand"/> used to handle showing the toolbox.</summary>
		public RelayCommand<MouseButtonEventArgs> ShowToolboxCommand { get; private set; }

		private ITestSuite _testSuite;

		/// <summary>
		/// Gets or sets the <see cref="ITestSuite"/> the designer is working with.
		/// </summary>
		public ITestSuite TestSuite
		{
			get { return _testSuite; }
			set
			{
				// Event handlers move with the suite: the old suite's handlers are removed before
				// the new suite's are added, so only the current suite can trigger server status
				// resets or file renames.
				if (_testSuite == value) return;
				if (_testSuite != null)
				{
					_testSuite.PropertyChanged -= TestSuitePropertyChanged;
					_testSuite.GroupNameChanged -= GroupNameChanged;
					TestSuites.Remove(_testSuite);
				}
				_testSuite = value;
				if (_testSuite != null)
				{
					_testSuite.PropertyChanged += TestSuitePropertyChanged;
					_testSuite.GroupNameChanged += GroupNameChanged;
					TestSuites.Add(_testSuite);
					// Links the suite to this designer's InstanceId for messenger routing.
					TestSuiteMessenger.AssociateTestSuite(_testSuite, InstanceId);
				}

				// Selection is reset to the new suite's first group and test, or cleared when the
				// suite is null.
				SynchronizeTestSuiteItems();
				RaisePropertyChanged(TestSuitePropertyName);
			}
		}

		private ITestAssetCollection _currentTargetAssetCollection;

		/// <summary>
		/// Mirrors changes from the model's asset collection into Assets: assets missing from
		/// Assets are added, and assets no longer in the model are removed. A removed asset's
		/// content file is deleted unless it is locked.
		/// </summary>
		private void CurrentTargetAssetsChanged(object sender, EventArgs e)
		{
			// Changes that the view model itself caused are ignored: those made while resyncing a
			// suite and those made while Assets is being pushed into the model.
			if (_isSettingTestSuite || _isModifyingAssets) return;
			_isModifyingAssets = true;
			var targetCollection = _currentTargetAssetCollection;
			if (targetCollection == null)
			{
				Assets.Clear();
			}
			else
			{
				targetCollection
					.Where(asset => !Assets.Contains(asset))
					.Each(Assets.Add);
				// The stale assets are copied to a list first because Assets is changed while they
				// are walked.
				Assets.Where(x => !targetCollection.Contains(x))
					.ToList()
					.Each(asset =>
					{
						Assets.Remove(asset);
						if (asset.LockContentFile)
						{
							return;
						}

						var oldPath = targetCollection.GetAssetFileName(asset);
						if (File.Exists(oldPath))
						{
							File.Delete(oldPath);
						}
					});
			}
			_isModifyingAssets = false;
		}

		private string _testSuiteFilepath;

		/// <summary>
		/// Gets or sets the filepath of the test suite being designed.
		/// </summary>
		public string TestSuiteFilepath
		{
			get { return _testSuiteFilepath; }

			set
			{
				if (_testSuiteFilepath == value) return;
				_testSuiteFilepath = value;
				RaisePropertyChanged("TestSuiteFilepath");
			}
		}

		/// <summary>
		/// Gets a collection of menu items to be added to the test suite designer tree view context menu.
		/// </summary>
		public ObservableCollection<MenuItem> TestSuiteTreeViewContextMenuItems { get; private set; }

		/// <summary>
		/// Gets the test suites being/to be designed.
		/// </summary>
		public ObservableCollection<object> TestSuites { get; private set; }

		private ITestSuiteCustomKey _selectedCustomKey;

		/// <summary>
		/// Gets or sets the custom key to be edited.
		/// </summary>
		public ITestSuiteCustomKey SelectedCustomKey
		{
			get { return _selectedCustomKey; }

			set
			{
				if (_selectedCustomKey == value) return;
				_selectedCustomKey = value;
				RaisePropertyChanged(SelectedCustomKeyPropertyName);
				DeleteCustomKeyCommand.RaiseCanExecuteChanged();
			}
		}

		/// <summary>
		/// Removes the selected key from the suite and clears the selection, which also disables
		/// the delete command.
		/// </summary>
		private void DeleteCustomKey()
		{
			if (SelectedCustomKey != null)
			{
				_testSuite.CustomKeys.Remove(SelectedCustomKey);
				SelectedCustomKey = null;
			}
		}

		private void AddCustomKey()
		{
			// Picks the first free name, compared without regard to case: "New Key", then "New Key
			// (2)", "New Key (3)" and so on. The index is incremented before the first format, so
			// "(1)" is never produced.
			const string newKeyBaseName = "New Key";
			var selectedName = newKeyBaseName;
			var index = 1;

			while (_testSuite.CustomKeys.Any(x => string.Equals(x.Key, selectedName, StringComparison.OrdinalIgnoreCase)))
			{
				++index;
				selectedName = string.Format(CultureInfo.CurrentCulture, "{0} ({1})", newKeyBaseName, index);
			}

			var key = new TestSuiteCustomKey(selectedName, string.Empty);
			_testSuite.CustomKeys.Add(key);
			SelectedCustomKey = key;
		}

		/// <summary>
		/// Gets a collection of all known parameters.
		/// </summary>
		public static IEnumerable<Type> ParameterTypes
		{
			get { return TestSuiteParameterSet.SupportedParameterTypes; }
		}

		/// <summary>
		/// Gets a collection of reserved custom key/filter values.
		/// </summary>
		public static IList<ReservedFilterItem> ReservedFilters
		{
			// A new list of wrappers is built on every read.
			get { return TestSuiteCustomKey.GetReservedKeys().Select(x => new ReservedFilterItem(x)).ToList(); }
		}

		private TestSuiteParameter _selectedParameter;

		/// <summary>
		/// Gets or sets the selected <see cref="TestSuiteParameter"/> to be edited.
		/// </summary>
		public TestSuiteParameter SelectedParameter
		{
			get { return _selectedParameter; }

			set
			{
				if (_selectedParameter == value) return;
				_selectedParameter = value;
				RaisePropertyChanged(SelectedParameterPropertyName);
				DeleteParameterCommand.RaiseCanExecuteChanged();
			}
		}

		private void DeleteParameter()
		{
			if (SelectedParameter != null)
			{
				_testSuite.Parameters.Parameters.Remove(SelectedParameter);
				SelectedParameter = null;
			}
		}

		private void AddParameter()
		{
			// Naming follows AddCustomKey, giving "New Parameter", then "New Parameter (2)". The
			// new parameter is a string with an empty value, and the list is sorted after the
			// insert.
			const string newKeyBaseName = "New Parameter";
			var selectedName = newKeyBaseName;
			var index = 1;

			while (_testSuite.Parameters.Parameters.Any(x => string.Equals(x.Name, selectedName, StringComparison.OrdinalIgnoreCase)))
			{
				++index;
				selectedName = string.Format(CultureInfo.CurrentCulture, "{0} ({1})", newKeyBaseName, index);
			}

			var param = new TestSuiteParameter { Name = selectedName, Type = typeof(string), Value = string.Empty };

			_testSuite.Parameters.Parameters.Add(param);
			_testSuite.Parameters.SortParameters();
			SelectedParameter = param;
		}

		private ITestSuiteParameterMapping _selectedParameterMapping;

		/// <summary>
		/// Gets or sets the selected parameter mapping to be edited.
		/// </summary>
		public ITestSuiteParameterMapping SelectedParameterMapping
		{
			get { return _selectedParameterMapping; }

			set
			{
				if (_selectedParameterMapping == value) return;

				// The field is cleared first so that setting SelectedParameterMappingParameter
				// below only selects the parameter matching the mapping's name. It does not write
				// that name back into the mapping.
				_selectedParameterMapping = null;
				// The matching parameter is found by name without regard to case, and is null when
				// none matches.
				SelectedParameterMappingParameter = value != null
					? TestSuite.Parameters.Parameters.FirstOrDefault(x => string.Equals(x.Name, value.ParameterName, StringComparison.OrdinalIgnoreCase))
					: null;
				_selectedParameterMapping = value;
				RaisePropertyChanged(SelectedParameterMappingPropertyName);
			}
		}

		private ITestSuiteParameter _selectedParameterMappingParameter;

		/// <summary>
		/// Gets or sets the selected parameter mapping's parameter to be edited.
		/// </summary>
		public ITestSuiteParameter SelectedParameterMappingParameter
		{
			get { return _selectedParameterMappingParameter; }

			set
			{
				if (_selectedParameterMappingParameter == value) return;

				_selectedParameterMappingParameter = value;

				// Once a mapping is selected, picking a different parameter renames the mapping's
				// ParameterName to it.
				if ((SelectedParameterMapping != null) && (value != null))
				{
					SelectedParameterMapping.ParameterName = value.Name;
				}

				RaisePropertyChanged(SelectedParameterMappingParameterPropertyName);
			}
		}

		private IDataDrivenDataTarget _selectedDataDrivenDataTarget;

		public IDataDrivenDataTarget SelectedDataDrivenDataTarget
		{
			get { return _selectedDataDrivenDataTarget; }

			set
			{
				if (_selectedDataDrivenDataTarget == value) return;

				_selectedDataDrivenDataTarget = value;

				RaisePropertyChanged("SelectedDataDrivenDataTarget");
			}
		}

		#region Annotation Tree View

		private IAnnotationTarget _selectedAnnotationTreeItem;

		public IAnnotationTarget SelectedAnnotationTreeItem
		{
			get
			{
				return _selectedAnnotationTreeItem;
			}
			set
			{
				if (_selectedAnnotationTreeItem == value) return;

				_selectedAnnotationTreeItem = value;

				AddAnnotationCommand.RaiseCanExecuteChanged();

				RaisePropertyChanged(SelectedAnnotationTreeItemPropertyName);
			}
		}

		private IAnnotation _selectedAnnotation;

		public IAnnotation SelectedAnnotation
		{
			get
			{
				return _selectedAnnotation;
			}

			set
			{
				if (_selectedAnnotation == value) return;

				_selectedAnnotation = value;

				DeleteAnnotationCommand.RaiseCanExecuteChanged();

				RaisePropertyChanged(SelectedAnnotationPropertyName);
			}
		}


		private IAnnotationType _selectedAnnotationType;

		public IAnnotationType SelectedAnnotationType
		{
			get
			{
				return _selectedAnnotationType;
			}

			set
			{
				if (_selectedAnnotationType == value) return;

				_selectedAnnotationType = value;

				RaisePropertyChanged("SelectedAnnotationType");

				// Editing is allowed only for types whose name matches no standard annotation
				// type, compared without regard to case. This flag gates the delete type command.
				CanEditSelectedAnnotationType = _selectedAnnotationType != null
												&& AnnotationType.StandardAnnotationTypes.None(
													x => string.Equals(x.AnnotationTypeName, _selectedAnnotationType.AnnotationTypeName, StringComparison.OrdinalIgnoreCase));

			}
		}

		private bool _canEditSelectedAnnotationType;
		public bool CanEditSelectedAnnotationType
		{
			get { return _canEditSelectedAnnotationType; }

			set
			{
				if (_canEditSelectedAnnotationType == value) return;

				_canEditSelectedAnnotationType = value;

				RaisePropertyChanged("CanEditSelectedAnnotationType");

				DeleteAnnotationTypeCommand.RaiseCanExecuteChanged();
			}
		}

		private bool _synchronizingAnnotationTypes;

		public bool SynchronizingAnnotationTypes
		{
			get { return _synchronizingAnnotationTypes; }

			set
			{
				if (_synchronizingAnnotationTypes == value) return;

				_synchronizingAnnotationTypes = value;

				RaisePropertyChanged("SynchronizingAnnotationTypes");
			}
		}

		private void AddAnnotationType()
		{
			// The placeholder's name and description are each run through GetUniqueName against
			// the suite's existing types before the type is added.
			AnnotationType newAnnotationType = new AnnotationType("AnnotationType", "New Annotation Type");
			newAnnotationType.AnnotationTypeName = newAnnotationType.GetUniqueName(TestSuite.AnnotationTypes, x => x.AnnotationTypeName);
			newAnnotationType.AnnotationDescription = newAnnotationType.GetUniqueName(TestSuite.AnnotationTypes, x => x.AnnotationDescription);
			TestSuite.AnnotationTypes.Add(newAnnotationType);
		}

		private void DeleteAnnotationType()
		{
			TestSuite.AnnotationTypes.Remove(SelectedAnnotationType);

			SelectedAnnotationType = null;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		private void SyncAnnotationTypes()
		{
			// Sync needs an effective server URL. Without one an error is shown and no task
			// starts.
			if (string.IsNullOrWhiteSpace(TestSuite.EffectiveServerUrl))
			{
				_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_SyncAnnotationTypes_Not_associated_with_a_LegiTest_Server, Resources.TestSuiteDesignerViewModel_SyncAnnotationTypes_The_test_suite_must_be_associated_with_a_LegiTest_server_in_order_to_synchronize_annotation_types_);
				return;
			}

			SynchronizingAnnotationTypes = true;
			Task.Factory.StartNew(() =>
			{
				try
				{
					// The client is built non-quiet here, so a dispatcher is passed to the
					// factory. The fetched types are applied to the suite on the dispatcher
					// thread.
					var api = CreateApiClient(false);
					var messageTypes = api.GetAllAnnotationTypes();
					_dispatcherWrapper.BeginInvoke(() => TestSuite.SynchronizeAnnotationTypes(messageTypes));
				}
				catch (Exception exc)
				{
					_dispatcherWrapper.BeginInvoke(() =>
					{
						_dialogProvider.ShowException(exc, "synchronizing annotation types", true, typeof(TestSuiteDesignerViewModel).Assembly);
					});
				}
				finally
				{
					_dispatcherWrapper.BeginInvoke(() =>
					{
						SynchronizingAnnotationTypes = false;
					});
				}
			});
		}

		private void DeleteAnnotation()
		{
			if (SelectedAnnotationTreeItem == null || SelectedAnnotation == null)
			{
				return;
			}

			SelectedAnnotationTreeItem.Annotations.Remove(SelectedAnnotation);
			SelectedAnnotation = null;
		}

		private void AddAnnotation()
		{
			if (SelectedAnnotationTreeItem == null)
			{
				_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_AddAnnotation_No_test_or_group_selected, Resources.TestSuiteDesignerViewModel_AddAnnotation_Please_select_a_test_or_group_in_order_to_add_an_annotation_);
				return;
			}

			// The first suite annotation type not already used by the selected item is chosen, so
			// this command adds each type to an item at most once.
			var availableType = _testSuite.AnnotationTypes.FirstOrDefault(x => SelectedAnnotationTreeItem.Annotations.None(a => a.AnnotationType == x));

			if (availableType == null)
			{
				_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_AddAnnotation_No_available_annotation_types, Resources.TestSuiteDesignerViewModel_AddAnnotation_There_are_no_more_available_annotation_types_to_add_to_the_selected_item_);
				return;
			}

			var newAnnotation = new Annotation() { AnnotationType = availableType, AnnotationContent = string.Empty };
			SelectedAnnotationTreeItem.Annotations.Add(newAnnotation);

			SelectedAnnotation = newAnnotation;
		}


		#endregion


		#region Coverage

		private ICoverageTargetContainer _selectedCoverageTreeItem;

		/// <summary>
		/// Gets or sets the currently selected item in the coverage tree.
		/// </summary>
		public ICoverageTargetContainer SelectedCoverageTreeItem
		{
			get
			{
				return _selectedCoverageTreeItem;
			}
			set
			{
				if (_selectedCoverageTreeItem == value) return;

				_selectedCoverageTreeItem = value;

				RaisePropertyChanged(SelectedCoverageTreeItemPropertyName);
			}
		}

		private ICoverageTarget _selectedCoverageTarget;

		/// <summary>
		/// Gets or sets the currently selected coverage target.
		/// </summary>
		public ICoverageTarget SelectedCoverageTarget
		{
			get
			{
				return _selectedCoverageTarget;
			}

			set
			{
				if (_selectedCoverageTarget == value) return;

				_selectedCoverageTarget = value;

				RaisePropertyChanged(SelectedCoverageTargetPropertyName);
			}
		}

		private CalculatedCoverageReportWrapper _currentCoverageReport;

		public CalculatedCoverageReportWrapper CurrentCoverageReport
		{
			get
			{
				return _currentCoverageReport;
			}
			set
			{
				if (_currentCoverageReport == value) return;

				// The displayed items are cleared before the field changes, so a null report
				// leaves an empty list and the overview header.
				CurrentCoverageReportItems.Clear();

				_currentCoverageReport = value;

				if (_currentCoverageReport != null)
				{
					CoverageReportsHeader = string.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CurrentCoverageReport_Viewing_coverage_report___0_, _currentCoverageReport.Name);
					// Each report item is wrapped for binding, and the header names the opened
					// report.
					_currentCoverageReport.ReportItems.Select(x => new CalculatedCoverageReportItemWrapper(x)).Each(CurrentCoverageReportItems.Add);
				}
				else
				{
					CoverageReportsHeader = Resources.TestSuiteDesignerViewModel_CurrentCoverageReport_System_Coverage_Reports;
				}

				RaisePropertyChanged(CurrentCoverageReportPropertyName);
			}
		}

		public ObservableCollection<CalculatedCoverageReportItemWrapper> CurrentCoverageReportItems { get; private set; }

		#region Coverage Reports

		private const string CoverageReportsHeaderPropertyName = "CoverageReportsHeader";
		private string _coverageReportsHeader = Resources.TestSuiteDesignerViewModel_CurrentCoverageReport_System_Coverage_Reports;

		public string CoverageReportsHeader
		{
			get
			{
				return _coverageReportsHeader;
			}
			set
			{
				if (_coverageReportsHeader == value) return;
				_coverageReportsHeader = value;
				RaisePropertyChanged(CoverageReportsHeaderPropertyName);
			}
		}

		private const string IsLoadingCoverageReportPropertyName = "IsLoadingCoverageReport";
		private bool _isLoadingCoverageReport;

		public bool IsLoadingCoverageReport
		{
			get
			{
				return _isLoadingCoverageReport;
			}
			set
			{
				if (_isLoadingCoverageReport == value) return;
				_isLoadingCoverageReport = value;
				RaisePropertyChanged(IsLoadingCoverageReportPropertyName);
			}
		}

		private const string MaxDegreeOfParallelismPropertyName = "MaxDegreeOfParallelism";
		private bool _isModifyingAssets;
		private int _maxDegreeOfParallelism;

		/// <summary>
		/// Sets the amount of parallelized threads to run a selected test with
		/// </summary>
		public int MaxDegreeOfParallelism
		{
			get
			{
				return _maxDegreeOfParallelism;
			}
			set
			{
				// A change pushes the value into the selected test through
				// OnMaxDegreeOfParallelismChanged.
				if (_maxDegreeOfParallelism == value) { return; }
				_maxDegreeOfParallelism = value;
				RaisePropertyChanged(MaxDegreeOfParallelismPropertyName);
				OnMaxDegreeOfParallelismChanged();
			}
		}

		private void ReloadCoverageReports()
		{
			if (string.IsNullOrWhiteSpace(_testSuite.EffectiveServerUrl))
			{
				_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_ReloadCoverageReports_Cannot_load_reports, Resources.TestSuiteDesignerViewModel_ReloadCoverageReports_Cannot_load_coverage_reports_for_a_test_suite_not_associated_with_a_LegiTest_server);
				return;
			}

			IsLoadingCoverageReport = true;
			// The list is emptied before the fetch, and IsLoadingCoverageReport stays true until
			// the task's finally block runs on the dispatcher.
			AvailableCoverageReports.Clear();
			Task.Factory.StartNew(() => ReloadCoverageReportsTask(false));
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		private void ReloadCoverageReportsTask(bool silent)
		{
			// The quiet flag given to CreateApiClient is the inverse of silent.
			var api = CreateApiClient(!silent);

			try
			{
				var reports = api.GetCoverageReports();
				if (reports != null)
				{
					// Each report is wrapped with a callback that opens that same report through
					// ShowCoverageReport.
					_dispatcherWrapper.BeginInvoke(() => reports.Each(x =>
														AvailableCoverageReports.Add(new CoverageReportWrapper(x, () => ShowCoverageReport(x))))
					);
				}

			}
			catch (Exception exc)
			{
				if (!silent)
				{
					_dispatcherWrapper.BeginInvoke(() =>
					{
						_dialogProvider.ShowException(exc, Resources.TestSuiteDesignerViewModel_ReloadCoverageReportsTask_loading_coverage_reports, true, typeof(TestSuiteDesignerViewModel).Assembly);
					});
				}
			}
			finally
			{
				_dispatcherWrapper.BeginInvoke(() =>
				{
					IsLoadingCoverageReport = false;
				});
			}
		}

		private void ShowCoverageReport(CoverageReportModel coverageReport)
		{
			IsLoadingCoverageReport = true;
			// Clearing the current report first shows an empty list while the report with the
			// given Id is fetched.
			CurrentCoverageReport = null;
			Task.Factory.StartNew(() => LoadCoverageReportTask(coverageReport.Id));
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled")]
		private void LoadCoverageReportTask(long id)
		{
			var api = CreateApiClient(false);

			try
			{
				var report = api.GetCoverageReport(id, false);
				// A null report from the server leaves CurrentCoverageReport null, which returns
				// the view to the report list header.
				_dispatcherWrapper.BeginInvoke(() => CurrentCoverageReport = report != null ? new CalculatedCoverageReportWrapper(report) : null);
			}
			catch (Exception exc)
			{
				_dispatcherWrapper.BeginInvoke(() =>
				{
					_dialogProvider.ShowException(exc, Resources.TestSuiteDesignerViewModel_LoadCoverageReportTask_loading_coverage_report, true, typeof(TestSuiteDesignerViewModel).Assembly);
				});
			}
			finally
			{
				_dispatcherWrapper.BeginInvoke(() =>
				{
					IsLoadingCoverageReport = false;
				});
			}
		}

		public RelayCommand BackToCoverageReportsCommand { get; private set; }

		public void BackToCoverageReports()
		{
			CurrentCoverageReport = null;
		}

		public RelayCommand ReloadCoverageReportsCommand { get; private set; }

		public ObservableCollection<CoverageReportWrapper> AvailableCoverageReports { get; private set; }

		#endregion

		public RelayCommand IncreaseMaxDegreeOfParallelismCommand { get; private set; }

		private void AddCoverageTarget()
		{
			if (SelectedCoverageTreeItem == null)
			{
				_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_CoverageTargetItemDoubleClicked_No_test_or_group_selected, Resources.TestSuiteDesignerViewModel_CoverageTargetItemDoubleClicked_Please_select_a_test_or_group_in_order_to_associate_the_selected_coverage_target_with_it_);
				return;
			}

			var item = new CoverageTarget();

			if (SelectedSearchItem != null)
			{
				// A search result whose Path already exists in the selected item's targets is
				// rejected. Path comparison uses string equality.
				if (SelectedCoverageTreeItem.CoverageTargets.Any(x => x.Path == SelectedSearchItem.Path))
				{
					_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_AddCoverageTarget_Item_already_present, Resources.TestSuiteDesignerViewModel_AddCoverageTarget_The_selected_coverage_target_is_already_present_in_the_list_of_coverage_targets_for_the_selected_test_group_);
					return;
				}

				item.Path = SelectedSearchItem.Path;
				item.Name = SelectedSearchItem.ObjectName;
				item.ContextId = SelectedSearchItem.SolutionItemId;
			}
			else
			{
				// With no search selection, a blank target is added with an empty path and
				// Guid.Empty context. Its placeholder name is run through GetUniqueName against
				// the item's existing target names.
				item.Path = string.Empty;
				item.Name = "New coverage target";
				item.Name = item.GetUniqueName(SelectedCoverageTreeItem.CoverageTargets, x => x.Name);
				item.ContextId = Guid.Empty;
			}

			SelectedCoverageTreeItem.CoverageTargets.Add(item);
			SelectedCoverageTarget = item;
		}

		private void DeleteCoverageTarget()
		{
			if (SelectedCoverageTreeItem == null || SelectedCoverageTarget == null)
			{
				return;
			}

			SelectedCoverageTreeItem.CoverageTargets.Remove(SelectedCoverageTarget);
			SelectedCoverageTarget = null;
		}

		#endregion

		#region Quick Fixes

		/// <summary>
		/// Gets a collection of quick fix groups associated with the <see cref="SelectedTreeItem"/>.
		/// </summary>
		public ObservableCollection<IQuickFixGroup> QuickFixGroups { get; private set; }

		/// <summary>
		/// The list is rebuilt from scratch on each selection change. Only the suite, group and
		/// test object types supply fix groups; any other test object leaves the list empty.
		/// </summary>
		private void GatherQuickFixGroups()
		{
			QuickFixGroups.Clear();
			var selectedTestObject = _selectedTreeItem as ITestObject;

			if (selectedTestObject == null) return;

			IEnumerable<IQuickFixGroup> quickFixGroups = null;
			switch (selectedTestObject.TestObjectType)
			{
				case TestObjectType.TestSuite:
					// The cast goes to the concrete model class that matches the reported
					// TestObjectType.
					quickFixGroups = ((TestSuite)_selectedTreeItem).QuickFixGroups;
					break;
				case TestObjectType.TestGroup:
					quickFixGroups = ((TestGroup)_selectedTreeItem).QuickFixGroups;
					break;
				case TestObjectType.Test:
					quickFixGroups = ((Test)_selectedTreeItem).QuickFixGroups;
					break;
			}

			if (quickFixGroups != null)
			{
				quickFixGroups.Each(QuickFixGroups.Add);
			}
		}

		/// <summary>
		/// Interface method for notifying this view model to apply all quick fixes in the specified
		/// <paramref name="quickFixGroup"/>.
		/// </summary>
		/// <param name="quickFixGroup">The <see cref="IQuickFixGroup"/> to apply quick fixes from.</param>
		/// <exception cref="ArgumentNullException"><paramref name="quickFixGroup"/> is <see langword="null"/>.</exception>
		public void BulkApplyQuickFixes(IQuickFixGroup quickFixGroup)
		{
			if (quickFixGroup == null)
			{
				throw new ArgumentNullException("quickFixGroup");
			}

			quickFixGroup.ApplyFixes();

			// Fixes can change what is flagged, so the groups are gathered again after applying.
			GatherQuickFixGroups();
		}

		#endregion

		private void DeleteParameterMapping()
		{
			if (SelectedParameterMapping != null)
			{
				_testSuite.Parameters.Mappings.Remove(SelectedParameterMapping);
				SelectedParameterMapping = null;
			}
		}

		private void AddParameterMapping()
		{
			// Parameters are sorted before the dialog opens, and its result is applied to the
			// suite's parameters only when the dialog returns true.
			_testSuite.Parameters.SortParameters();

			var dialog = new ParameterizationDialog(TestSuite);
			var dialogResult = dialog.ShowVsDialog();

			if (dialogResult.HasValue && dialogResult.Value)
			{
				dialog.ApplyResultTo(_testSuite.Parameters);
			}
		}

		private void RunAllTests()
		{
			// The request is sent with this designer's InstanceId as token, so only receivers
			// registered for that token get it.
			Messenger.Default.Send(new RunTestSuiteTestsMessage(), InstanceId);
		}

		/// <summary>Handles the <see cref="Assets"/> <see cref="ObservableCollection{T}.CollectionChanged"/> event.</summary>
		/// <param name="sender">The object sending the event.</param>
		/// <param name="e">A <see cref="NotifyCollectionChangedEventArgs"/> containing information about the event.</param>
		private void AssetsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Mirrors edits to Assets into the model's asset collection for the selected item. It
			// does nothing when no suite is loaded, while a suite is resyncing, or while the view
			// model is filling Assets itself.
			if (e == null || _isModifyingAssets || _isSettingTestSuite || _testSuite == null) return;
			_isModifyingAssets = true;
			var targetCollection = _currentTargetAssetCollection;
			if (targetCollection != null)
			{
				switch (e.Action)
				{
					case NotifyCollectionChangedAction.Add:
						e.NewItems.OfType<ITestAsset>().Each(targetCollection.Add);
						break;
					case NotifyCollectionChangedAction.Remove:
						// A removal deletes the content file unless it is locked, clears parameter
						// mappings, and removes the asset from its owning collection.
						e.OldItems.OfType<ITestAsset>().Each(RemoveAsset);
						break;
					case NotifyCollectionChangedAction.Replace:
					case NotifyCollectionChangedAction.Move:
						e.NewItems.OfType<ITestAsset>().Each(targetCollection.Add);
						e.OldItems.OfType<ITestAsset>().Each(RemoveAsset);
						break;
					case NotifyCollectionChangedAction.Reset:
						// A reset empties the whole model collection without deleting content
						// files or clearing mappings.
						targetCollection.Clear();
						break;
				}
			}
			_isModifyingAssets = false;
		}

		private void RemoveAsset(ITestAsset asset)
		{
			if (!asset.LockContentFile)
			{
				// The file name comes from the asset's own owning collection, which can differ
				// from the selected item's collection.
				string fileName = asset.OwningCollection.GetAssetFileName(asset);

				if (File.Exists(fileName))
					File.Delete(fileName);
			}

			// clear all the parameter mappings for this asset
			TestSuite.Parameters.ClearMappingsFor(asset.UniqueId);
			asset.OwningCollection.Remove(asset);
		}

		/// <summary>Handles the <see cref="ExecutionTrackItems"/> <see cref="ObservableCollection{T}.CollectionChanged"/> event.</summary>
		/// <param name="sender">The object sending the event.</param>
		/// <param name="e">A <see cref="NotifyCollectionChangedEventArgs"/> event arguments.</param>
		private void ExecutionTrackItemsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Refills of ExecutionTrackItems done by the view model are skipped. Every user edit
			// is copied into the steps of the track at ExecutionTrackIndex.
			if (e == null || _isModifyingExecutionTracksCollection) return;
			if (SelectedTest == null || ExecutionTrackIndex < 0 && ExecutionTrackIndex >= SelectedTest.ExecutionTracks.Count) return;
			switch (e.Action)
			{
				case NotifyCollectionChangedAction.Add:
					// Items are inserted in reverse at the same start index so they keep their
					// order. Adding [x, y] at index 2 inserts y at 2 and then x at 2, giving x, y.
					e.NewItems.OfType<ITestStepAction>()
						.Reverse()
						.Each(x => SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Insert(e.NewStartingIndex, x));
					break;
				case NotifyCollectionChangedAction.Remove:
					e.OldItems.OfType<ITestStepAction>()
						.Each(x => SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Remove(x));
					break;
				case NotifyCollectionChangedAction.Replace:
				case NotifyCollectionChangedAction.Move:
					// For a replace or move, the old items are removed before the new ones are
					// inserted at NewStartingIndex.
					e.OldItems.OfType<ITestStepAction>()
						.Each(x => SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Remove(x));
					e.NewItems.OfType<ITestStepAction>()
						.Reverse()
						.Each(x => SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Insert(e.NewStartingIndex, x));
					break;
				case NotifyCollectionChangedAction.Reset:
					SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Clear();
					break;
			}
		}

		private void AssetsViewOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs notifyCollectionChangedEventArgs)
		{
			// For example, three assets all of another type than the selected filter set this flag
			// to true. An empty Assets always sets it to false.
			AllTestAssetsFiltered = Assets.Count > 0 && !Assets.Any(FilterAsset);
		}

		private bool FilterAsset(object o)
		{
			// The "All" entry, whose id is Guid.Empty, or no filter at all lets every item
			// through. Otherwise only assets whose UniqueTypeId matches are shown.
			if (SelectedTestAssetType == null || SelectedTestAssetType.UniqueTypeId == Guid.Empty) return true;
			var asset = o as ITestAsset;
			return asset != null && asset.UniqueTypeId == SelectedTestAssetType.UniqueTypeId;
		}

		/// <summary>
		/// Toggles the toolbox from view.
		/// </summary>
		/// <param name="args"></param>
		private void ShowToolbox(MouseButtonEventArgs args)
		{
			if (args == null) return;

			// The toolbox is shown on every click with event data, even when no area can be found.
			Messenger.Default.Send(new ShowToolboxMessage());

			// look for the area to switch to via the source's Tag property
			var areaSource = args.OriginalSource as FrameworkElement;
			if (areaSource == null)
			{
				var fce = args.OriginalSource as FrameworkContentElement;
				if (fce == null) return;
				areaSource = fce.Parent as FrameworkElement;
				if (areaSource == null) return;
			}

			var area = areaSource.Tag as string;
			if (!string.IsNullOrWhiteSpace(area)) OnSelectArea(area);
		}

		private void ShowStepEditor()
		{
			var namedItem = SelectedItem as INamedComponent;
			// While a name is being edited, this command ends the edit instead of opening the
			// editor pane.
			if (namedItem != null && namedItem.EditingName)
			{
				namedItem.EditingName = false;
				return;
			}

			Messenger.Default.Send(new ShowEditorPaneMessage(), InstanceId);
		}

		private void CancelLabelEdit()
		{
			var namedElement = SelectedItem as INamedComponent;
			if (namedElement != null)
			{
				namedElement.EditingName = false;
			}
		}

		private void ShowExceptionPicker()
		{
			var element = SelectedItem as ITestElement;
			if (element == null) return;

			var exceptionSelector = new ExceptionSelectorDialog(Resources.TestSuiteDesignerViewModel_ShowExceptionPicker_LegiTest_Expected_Exceptions, Resources.TestSuiteDesignerViewModel_ShowExceptionPicker_Choose_any_exceptions_that_this_test_element_should_be_expected_to_throw, element.ErrorConfiguration);

			var dialogResult = exceptionSelector.ShowVsDialog();
			if (!dialogResult.HasValue || !dialogResult.Value) return;

			// On OK the expected exception types are replaced by the checked items, the
			// derived-types option is copied, and the element is marked dirty.
			element.ErrorConfiguration.ExpectedExceptionTypes.Clear();
			exceptionSelector.CheckedItems.Each(element.ErrorConfiguration.ExpectedExceptionTypes.Add);
			element.ErrorConfiguration.IncludeDerivedTypes = exceptionSelector.IncludeDerivedTypes;
			element.SetDirty();
		}

		private void FindElementSources()
		{
			var testElement = SelectedItem as ITestElement;
			if (testElement == null) return;

			// Resource options are resolved to the steps that generate them. Asset options are
			// resolved to suite assets by UniqueId. The resulting entries go to the sources window
			// under this designer's InstanceId.
			var resourceOptions = testElement.CreationParameters.OfType<TestResourceOption>().ToList();
			var assetOptions = testElement.CreationParameters.OfType<TestAssetPickerOption>().ToList();
			var assets = _testSuite.GetAllAssets().Where(asset => assetOptions.Select(x => x.Value).Contains(asset.UniqueId)).ToDictionary(x => x.UniqueId);

			var sources = FindResourceSources(testElement);

			var wrappers = new List<TestElementSourceItem>();

			foreach (var option in resourceOptions)
			{
				// A resource option with no generating step found is left out of the window.
				if (sources.ContainsKey(option.Value))
				{
					var source = sources[option.Value].Item1;
					var resource = sources[option.Value].Item2;

					wrappers.Add(new TestElementSourceItem(source, option.Title, resource.ResourceKey));
				}
			}

			foreach (var option in assetOptions)
			{
				var asset = assets[option.Value];
				wrappers.Add(new TestElementSourceItem(asset, option.Title, asset.Name));
			}

			Messenger.Default.Send(new ShowSourcesWindowMessage(testElement.Name, wrappers, InstanceId));
		}

		/// <summary>
		/// Builds a map from resource key to the generating step and the resource. Keys are taken
		/// only from the element's TestResourceOption values, and the first step found for a key is
		/// kept.
		/// </summary>
		private static IDictionary<string, Tuple<ITestStepAction, ITestResource>> FindResourceSources(ITestElement testElement)
		{
			var resourceOptions = testElement.CreationParameters.OfType<TestResourceOption>().ToList();
			var sourceElements = testElement.FindSourceElements().ToList();
			var sources = new Dictionary<string, Tuple<ITestStepAction, ITestResource>>();

			foreach (var element in sourceElements)
			{
				var stepObject = element as ITestStepAction;
				if (stepObject == null) return sources;

				foreach (var resource in stepObject.GeneratedTestResources)
				{
					if (!resourceOptions.Select(x => x.Value).Contains(resource.ResourceKey)) return sources;

					sources.AddIfNotExists(resource.ResourceKey, new Tuple<ITestStepAction, ITestResource>(stepObject, resource));
				}
			}

			return sources;
		}

		private void GroupNameChanged(object sender, ElementNameChangedEventArgs<ITestGroup> e)
		{
			// For every enabled group, one name is taken from each NameSet: one set is fed the
			// current names, the other the same names with the renamed group's old name. A pair
			// whose names differ, ignoring case, becomes a file rename.
			var oldNameSet = new NameSet();
			var newNameSet = new NameSet();

			var renames = new List<Tuple<string, string>>();
			foreach (var testGroup in TestSuite.TestGroups.Where(x => x.IsEnabled))
			{
				var newName = oldNameSet.GetUniqueName(testGroup.Name);
				var oldName = newNameSet.GetUniqueName(testGroup == e.Element ? e.Element.OldName : testGroup.Name);

				if (!string.Equals(newName, oldName, StringComparison.OrdinalIgnoreCase))
					renames.Add(new Tuple<string, string>(oldName, newName));
			}

			if (!renames.Any())
				return;

			CustomToolSuspensionTracker.Suspend(TestSuite.UniqueId);
			var modified = true;
			// A rename is applied only when its target is not the source of another pending
			// rename. With A to B and B to C, B to C runs first and A to B runs on the next pass.
			// The loop stops when a pass applies nothing, so a cycle such as A to B and B to A
			// stays unapplied.
			while (modified && renames.Count > 0)
			{
				modified = false;

				for (var j = 0; j < renames.Count; j++)
				{
					var currentRename = renames[j];
					var hasReferences = false;

					for (var k = 0; k < renames.Count; k++)
					{
						if (k == j) continue;

						var potentiallyConflictingRename = renames[k];
						if (string.Equals(currentRename.Item2, potentiallyConflictingRename.Item1, StringComparison.OrdinalIgnoreCase))
						{
							hasReferences = true;
							break;
						}
					}

					if (hasReferences) continue;

					VsHierarchyHelper.RenameFiles(TestSuiteFilepath, TestSuite.Name, currentRename.Item1, currentRename.Item2);

					renames.RemoveAt(j);
					modified = true;
					// The scan restarts after each applied rename because RemoveAt shifts the
					// later indexes.
					break;
				}
			}
		}

		private void TestSuitePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Changing the server URL or the publish flag invalidates the last validation result
			// and re-evaluates both server commands.
			if (e.PropertyName == "ServerUrl" || e.PropertyName == "PublishToServer")
			{
				ServerValidationStatus = ServerValidationState.None;
				ValidateServerCommand.RaiseCanExecuteChanged();
				ChangeServerCredentialsCommand.RaiseCanExecuteChanged();
			}
		}

		private void OnExecutionTrackCountChanged()
		{
			// The text is one-based. Index 1 of 3 tracks reads "(2 / 3)", and it is empty with no
			// test selected.
			ExecutionTrackIndexDescription = SelectedTest != null
				? String.Format(CultureInfo.CurrentCulture, "({0} / {1})", (ExecutionTrackIndex + 1), SelectedTest.ExecutionTracks.Count)
				: String.Empty;
		}

		private void OnExecutionTrackChanged()
		{
			// The guard keeps the clear and refill below from being written back into the track by
			// ExecutionTrackItemsOnCollectionChanged.
			_isModifyingExecutionTracksCollection = true;
			ExecutionTrackItems.Clear();

			OnExecutionTrackCountChanged();

			// An index of -1, or one outside the track range, leaves the list empty.
			if (SelectedTest != null
				&& ExecutionTrackIndex >= 0
				&& ExecutionTrackIndex < SelectedTest.ExecutionTracks.Count)
			{
				SelectedTest.ExecutionTracks[ExecutionTrackIndex].Steps.Each(ExecutionTrackItems.Add);
			}

			MoveToPreviousExecutionTrackCommand.RaiseCanExecuteChanged();
			MoveToNextExecutionTrackCommand.RaiseCanExecuteChanged();
			DeleteExecutionTrackCommand.RaiseCanExecuteChanged();
			AddExecutionTrackCommand.RaiseCanExecuteChanged();
			_isModifyingExecutionTracksCollection = false;
		}

		private void MoveUp()
		{
			MoveItem(x => x - 1, true);
		}

		private void MoveDown()
		{
			MoveItem(x => x + 1, true);
		}

		/// <summary>
		/// CanMoveUp and CanMoveDown run MoveItem with modify false, so the same bounds check
		/// serves both execution and CanExecute.
		/// </summary>
		private bool CanMoveUp()
		{
			return MoveItem(x => x - 1, false);
		}

		private bool CanMoveDown()
		{
			return MoveItem(x => x + 1, false);
		}

		/// <summary>
		/// Moves the item.
		/// </summary>
		/// <param name="modifyIndex">The next index.</param>
		/// <param name="modify">if set to <c>true</c> [modify].</param>
		/// <returns><c>true</c> if the move is valid, <c>false</c> otherwise.</returns>
		private bool MoveItem(Func<int, int> modifyIndex, bool modify)
		{
			// Groups move within their suite's group list and tests within their group's test
			// list. Items without an owner cannot move.
			if (SelectedTreeItem == null) return false;

			var group = SelectedTreeItem as ITestGroup;
			if (group?.OwningSuite != null) return ModifyItemPosition(group.OwningSuite.TestGroups, group, modifyIndex, modify);

			var test = SelectedTreeItem as ITest;
			return test?.OwningGroup != null && ModifyItemPosition(test.OwningGroup.Tests, test, modifyIndex, modify);
		}

		private static bool ModifyItemPosition<T>(IList<T> collection, T item, Func<int, int> modifyIndex, bool modify)
		{
			var index = collection.IndexOf(item);
			var nextIndex = modifyIndex(index);

			// The target index must fall inside the list. In a list of 3, moving the first item up
			// gives -1 and moving the last item down gives 3; both are refused.
			if (nextIndex < 0 || nextIndex >= collection.Count) return false;

			if (!modify) return true;

			// The item is removed before it is reinserted, so nextIndex refers to the shortened
			// list. For a neighbour swap the result is the same.
			collection.Remove(item);
			collection.Insert(nextIndex, item);
			return true;
		}

		private void OnMoveToPreviousExecutionTrack()
		{
			var newIndex = ExecutionTrackIndex - 1;
			// Moving back from the first track wraps to the last; with 3 tracks, index 0 becomes
			// 2.
			if (newIndex < 0) newIndex = SelectedTest.ExecutionTracks.Count - 1;
			ExecutionTrackIndex = newIndex;
		}

		private void OnMaxDegreeOfParallelismChanged()
		{
			if (SelectedTest == null) { return; }
			SelectedTest.MaxDegreeOfParallelism = MaxDegreeOfParallelism;
		}

		private void OnMoveToNextExecutionTrack()
		{
			var newIndex = ExecutionTrackIndex + 1;
			// Moving on from the last track wraps to the first; with 3 tracks, index 2 becomes 0.
			if (newIndex >= SelectedTest.ExecutionTracks.Count) newIndex = 0;
			ExecutionTrackIndex = newIndex;
		}

		private void OnAddExecutionTrack()
		{
			// The new track is appended and the count text updated; the current index stays where
			// it was.
			SelectedTest.ExecutionTracks.Add(new TestExecutionTrack());
			OnExecutionTrackCountChanged();
		}

		private void OnDeleteExecutionTrack()
		{
			var executionTrack = SelectedTest.ExecutionTracks[ExecutionTrackIndex];
			if (executionTrack == null) return;
			if (CheckDeleteComponent(executionTrack))
			{
				// Reassigning the same index makes the setter clamp it. Deleting track index 2 of
				// 3 leaves index 1. Deleting a middle track keeps the index, so the setter returns
				// early, which is why OnExecutionTrackChanged is called explicitly afterwards.
				var newIndex = ExecutionTrackIndex;
				SelectedTest.ExecutionTracks.RemoveAt(newIndex);
				ExecutionTrackIndex = newIndex;
				OnExecutionTrackChanged();
			}
		}

		private void OnDeleteItem(ITestObject testObject)
		{
			if (testObject == null || !CheckDeleteComponent(testObject)) return;
			OnDelete(testObject);
		}

		[SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not required")]
		private bool CheckDeleteComponent(ITestObject component)
		{
			var title = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CheckDeleteComponent_Delete__0_, component.ComponentTypeName.ToLowerInvariant());

			// Execution tracks have no meaningful name, so their confirmation omits it. Other
			// objects are named in the message.
			var message = component.TestObjectType == TestObjectType.ExecutionTrack
				? String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CheckDeleteComponent_Are_you_sure_you_want_to_delete_this__0__, component.ComponentTypeName.ToLowerInvariant())
				: String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CheckDeleteComponent_Are_you_sure_you_want_to_delete_the__0____1___, component.ComponentTypeName.ToLowerInvariant(), component.Name);

			return _dialogProvider.ShowYesNo(DialogType.Warning, title, message);
		}

		private void OnDelete(ITestObject testObject)
		{
			var test = testObject as ITest;
			// Tests are deleted only when they belong to a group, and groups only when a suite is
			// loaded.
			if (test?.OwningGroup != null)
			{
				OnDeleteTest(test);
				return;
			}

			var testGroup = testObject as ITestGroup;
			if (testGroup != null && TestSuite != null)
			{
				OnDeleteTestGroup(testGroup);
			}
		}

		private void OnDeleteItems(IEnumerable<object> items)
		{
			if (items == null) throw new ArgumentNullException("items");

			var testObjects = items.OfType<ITestObject>().ToList();

			if (!testObjects.Any()) return;

			// A single item gets its own confirmation naming it. Several items get one generic
			// confirmation, after which each is deleted with no further prompt.
			if (testObjects.Count == 1)
			{
				OnDeleteItem(testObjects[0]);
				return;
			}

			if (_dialogProvider.ShowYesNo(DialogType.Warning, String.Format(CultureInfo.CurrentCulture, Resources.AreYouSureYouWantToDeleteTheSelectedXXX, Resources.Items), String.Empty))
				testObjects.Each(OnDelete);
		}

		private void OnDeleteTest(ITest test)
		{
			var itemWasSelected = test == SelectedTest;
			var owningGroup = test.OwningGroup;
			var testIndex = owningGroup.Tests.IndexOf(test);

			// Parameter mappings are cleared for every element and asset of the test before it is
			// removed from the group.
			var elementIds = test.GetAllElements().Select(x => x.UniqueId);
			var assetIds = test.Assets.Select(x => x.UniqueId);
			TestSuite.Parameters.ClearMappingsFor(elementIds.Concat(assetIds));

			owningGroup.Tests.Remove(test);

			if (itemWasSelected)
			{
				// The previous neighbour is selected next. With tests A, B, C, deleting B selects
				// A, and deleting A selects the new first test, B. An emptied group selects no
				// test.
				SelectedTest = owningGroup.Tests.Any()
					? owningGroup.Tests[testIndex > 0 ? testIndex - 1 : 0]
					: null;
			}
		}

		private void OnDeleteTestGroup(ITestGroup testGroup)
		{
			var itemWasSelected = testGroup == SelectedTestGroup;
			var groupIndex = TestSuite.TestGroups.IndexOf(testGroup);
			var elementIds = testGroup.GetAllElements().Select(x => x.UniqueId);
			var assetIds = testGroup.GetAllAssets().Select(x => x.UniqueId);
			TestSuite.Parameters.ClearMappingsFor(elementIds.Concat(assetIds));

			TestSuite.TestGroups.Remove(testGroup);

			if (itemWasSelected)
			{
				// Selection moves to the previous group, or to the first when the deleted group
				// was first. The tree selection follows it.
				var newGroup = TestSuite.TestGroups.Any()
					? TestSuite.TestGroups[groupIndex > 0 ? groupIndex - 1 : 0]
					: null;
				SelectedTestGroup = newGroup;
				SelectedTreeItem = newGroup;
			}
		}

		private void OnNewTest()
		{
			var parentGroup = SelectedTreeItem as ITestGroup ?? (_selectedTreeItem as ITest)?.OwningGroup;
			if (parentGroup == null) return;
			// The default name counts existing tests plus one, formatted with the current culture.
			// A group with 2 tests produces "Test 3". The new test is then selected through a
			// message sent to this designer.
			var newTestName = String.Format(CultureInfo.CurrentCulture, "Test {0:N0}", parentGroup.Tests.Count + 1);
			var test = new Test { Name = newTestName };

			parentGroup.Tests.Add(test);
			Messenger.Default.Send(new SelectTestObjectMessage(test), InstanceId);
		}

		private void OnNewTestGroup()
		{
			if (TestSuite == null) return;

			// Named from the group count plus one and owned by the current suite. The new group
			// also becomes the tree selection.
			var newName = String.Format(CultureInfo.CurrentCulture, "Test Group {0:N0}", TestSuite.TestGroups.Count + 1);
			var group = new TestGroup { Name = newName, OwningSuite = TestSuite };

			TestSuite.TestGroups.Add(group);
			SelectedTreeItem = SelectedTestGroup = group;
		}

		private void OnImport()
		{
			var testObject = SelectedTreeItem as ITestObject;
			if (testObject == null) return;

			// Revalidation is turned off while ImportHandler runs and then done once at the end.
			_testSuite.DisableRevalidation = true;

			ImportHandler.ImportTo(testObject, _dialogProvider);

			_testSuite.DisableRevalidation = false;
			_testSuite.Revalidate();
		}

		private void OnSelectArea(string area)
		{
			SelectedArea = area;
		}

		private void OnSetIsAvailable(bool isAvailable)
		{
			IsAvailable = isAvailable;
		}

		private void PopulateTestItemsWithSelectedTest(ITest test)
		{
			_isModifyingExecutionTracksCollection = true;
			ExecutionTrackItems.Clear();
			// A null test resets the index and parallelism. Because no test is selected, the index
			// setter turns 0 into -1.
			if (test == null)
			{
				ExecutionTrackIndex = 0;
				MaxDegreeOfParallelism = 0;
				return;
			}
			// Every selected test is given at least one execution track, so index 0 is always
			// valid afterwards.
			if (!test.ExecutionTracks.Any())
			{
				test.ExecutionTracks.Add(new TestExecutionTrack());
			}
			ExecutionTrackIndex = 0;
			MaxDegreeOfParallelism = test.MaxDegreeOfParallelism;
			_isModifyingExecutionTracksCollection = false;
		}

		private void SynchronizeTestSuiteItems()
		{
			_isSettingTestSuite = true;
			Assets.Clear();
			SelectedTestGroup = null;
			SelectedTest = null;
			if (TestSuite == null) return;
			// A new suite starts with its first group selected and then its first test. The
			// chained assignments set both the tree item and the group or test selection.
			SelectedTreeItem = SelectedTestGroup = TestSuite.TestGroups.FirstOrDefault();
			if (SelectedTestGroup != null)
				SelectedTreeItem = SelectedTest = SelectedTestGroup.Tests.FirstOrDefault();
			_isSettingTestSuite = false;
		}

		private void ToggleAddItemMessageInclusion()
		{
			if (IsAvailable)
			{
				// Registration is tied to this instance as recipient. Unregistering with the same
				// handlers removes exactly these four subscriptions when the designer becomes
				// unavailable.
				Messenger.Default.Register<AddItemToTestSuiteMessage>(this, false, OnAddItemToTestSuiteMessage);
				Messenger.Default.Register<AddWizardToTestSuiteMessage>(this, false, OnAddWizardToTestSuiteMessage);
				Messenger.Default.Register<AddElementToTestSuiteMessage>(this, false, OnAddElementToTestSuiteMessage);
				Messenger.Default.Register<GetActiveTestSuiteDesignerViewModelMessage>(this, false, OnGetActiveTestSuiteDesignerViewModelMessage);
			}
			else
			{
				Messenger.Default.Unregister<AddItemToTestSuiteMessage>(this, OnAddItemToTestSuiteMessage);
				Messenger.Default.Unregister<AddWizardToTestSuiteMessage>(this, OnAddWizardToTestSuiteMessage);
				Messenger.Default.Unregister<AddElementToTestSuiteMessage>(this, OnAddElementToTestSuiteMessage);
				Messenger.Default.Unregister<GetActiveTestSuiteDesignerViewModelMessage>(this, OnGetActiveTestSuiteDesignerViewModelMessage);
			}
		}

		private void OnGetActiveTestSuiteDesignerViewModelMessage(GetActiveTestSuiteDesignerViewModelMessage message)
		{
			// Lets a sender find the available designer by filling the message's ActiveViewModel
			// with this instance.
			message.ActiveViewModel = this;
		}

		private void Parameterize()
		{
			var testObject = SelectedItem as ITestObject;
			if (testObject != null)
			{
				var wizard = new ParameterizationDialog(TestSuite, testObject);
				var result = wizard.ShowVsDialog();
				if (result.HasValue && result.Value)
				{
					wizard.ApplyResultTo(_testSuite.Parameters);
				}
			}
		}

		private void Rename()
		{
			var namedComponent = SelectedItem as INamedComponent;
			// Rename only turns on inline name editing. ShowStepEditor and CancelLabelEdit turn it
			// off again.
			if (namedComponent != null)
				namedComponent.EditingName = true;
		}


		private void MoveAsset()
		{
			var asset = SelectedItem as ITestAsset;
			if (asset != null)
			{
				AssetMover.MoveAsset(asset, _testSuite);
			}
		}

		private void FindAssetUsages()
		{
			var asset = SelectedItem as ITestAsset;
			if (asset == null) return;

			// Collects the ids of elements that use the asset, then prunes a tree rooted at the
			// suite down to those elements and their ancestors.
			var assetIds = TestSuite.AssetUsages.Where(x => x.AssetUniqueId == asset.UniqueId).Select(x => x.ElementUniqueId).ToList();
			var treeItems = new List<TreeItem>
			{
				new TreeItem(TestSuite, true, false)
			};

			FilterByAssetUsage(treeItems, assetIds);

			Messenger.Default.Send(new ShowUsagesWindowMessage(asset.Name, treeItems, InstanceId));
		}

		private static void FilterByAssetUsage(IList<TreeItem> treeItems, ICollection<Guid> assetIds)
		{
			// Children are pruned first, so a parent whose children have all been removed can
			// itself be dropped. A node stays when it uses the asset or keeps any child. After
			// RemoveAt the index is decremented so the next sibling is not skipped.
			for (int x = 0; x < treeItems.Count; x++)
			{
				FilterByAssetUsage(treeItems[x].Children, assetIds);

				var shouldDelete = treeItems[x].Item is INamedComponent
					? !assetIds.Contains(((INamedComponent)treeItems[x].Item).UniqueId) && treeItems[x].Children.Count < 1
					: treeItems[x].Children.Count < 1;

				if (!shouldDelete) continue;

				treeItems.RemoveAt(x);
				--x;
			}
		}

		[SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not required")]
		private void DeleteStep()
		{
			if (SelectedItem == null) return;

			var testStepAction = SelectedItem as ITestStepAction;

			var namedComponent = SelectedItem as INamedComponent;
			if (namedComponent != null)
			{
				// An element that serves as the enabled data-driven grid source for any test
				// cannot be deleted.
				if (TestSuite.TestGroups.SelectMany(x => x.Tests).Any(x => x.DataTarget.IsEnabled && x.DataTarget.GridDataProviderId == namedComponent.UniqueId))
				{
					_dialogProvider.ShowError(Resources.TestSuiteDesignerViewModel_DeleteStep_Cannot_delete_data_driven_source, Resources.TestSuiteDesignerViewModel_DeleteStep_This_element_is_being_used_as_the_source_for_data_driven_data_for_one_or_more_tests_and_cannot_be_deleted_);
					return;
				}
			}

			var dependentElements = new List<ITestElement>();

			if (testStepAction != null)
			{
				dependentElements.AddRange(testStepAction.FindDependentElements());
			}

			ITestObject selectedObject = null;
			// DetermineDeleteAction may add the dependents of an assertion or asset to
			// dependentElements, so the dependency text is built only after it returns.
			var deleteAction = DetermineDeleteAction(testStepAction, dependentElements, ref selectedObject);

			string objectDependencyText = null;
			// At most five dependent paths are listed. With 7 dependents, the first 5 paths are
			// shown along with the total 7 and the limit 5.
			if (dependentElements.Count > 5)
			{
				var aggregateText = dependentElements
					.Take(5)
					.Select(x => x.GetDescriptivePath())
					.Aggregate((x, y) => x + "\r\n" + y);
				objectDependencyText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_DeleteStep_ElementsDependOnSelectedElementLimited, aggregateText, dependentElements.Count, 5);
			}
			else if (dependentElements.Any())
			{
				var aggregateText = dependentElements
					.Select(x => x.GetDescriptivePath())
					.Aggregate((x, y) => x + "\r\n" + y);
				objectDependencyText = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_DeleteStep_ElementsDependOnSelectedElement, aggregateText);
			}

			// No action means the selection does not match the current area, and nothing is shown
			// or deleted.
			if (deleteAction != null)
			{
				var title = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CheckDeleteComponent_Delete__0_, selectedObject.ComponentTypeName.ToLowerInvariant());

				var message = String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_CheckDeleteComponent_Are_you_sure_you_want_to_delete_the__0____1___, selectedObject.ComponentTypeName.ToLowerInvariant(), selectedObject.Name);

				var results = string.IsNullOrWhiteSpace(objectDependencyText)
					? _dialogProvider.ShowYesNo(DialogType.Warning, title, message)
					: _dialogProvider.ShowYesNo(DialogType.Warning, title, message + Environment.NewLine + Environment.NewLine + objectDependencyText);

				if (results)
				{
					deleteAction();
				}
			}
		}

		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
		private Action DetermineDeleteAction(ITestStepAction testStepAction, List<ITestElement> dependentElements, ref ITestObject selectedObject)
		{
			Action deleteAction = null;

			// The selected area picks which collection the item is removed from. Removing from
			// ExecutionTrackItems or Assets also goes through their mirroring handlers, which
			// carry the removal into the model.
			switch (SelectedArea)
			{
				case "GroupInitialization":
					if (testStepAction != null && SelectedTestGroup != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTestGroup.GroupInitializationSteps);
						selectedObject = testStepAction;
					}
					break;

				case "GroupTeardown":
					if (testStepAction != null && SelectedTestGroup != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTestGroup.GroupTeardownSteps);
						selectedObject = testStepAction;
					}
					break;

				case "GroupLevelTestInitialization":
					if (testStepAction != null && SelectedTestGroup != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTestGroup.TestInitializationSteps);
						selectedObject = testStepAction;
					}
					break;

				case "GroupLevelTestTeardown":
					if (testStepAction != null && SelectedTestGroup != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTestGroup.TestTeardownSteps);
						selectedObject = testStepAction;
					}
					break;

				case "TestInitialization":
					if (testStepAction != null && SelectedTest != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTest.InitializationSteps);
						selectedObject = testStepAction;
					}
					break;

				case "Steps":
					if (testStepAction != null && SelectedTest != null)
					{
						deleteAction = () => RemoveElement(testStepAction, ExecutionTrackItems);
						selectedObject = testStepAction;
					}
					break;

				case "TestTeardown":
					if (testStepAction != null && SelectedTest != null)
					{
						deleteAction = () => RemoveElement(testStepAction, SelectedTest.TeardownSteps);
						selectedObject = testStepAction;
					}
					break;

				case "Assertions":
					var testAssertion = SelectedItem as ITestAssertion;
					if (testAssertion != null && SelectedTest != null)
					{
						dependentElements.AddRange(testAssertion.FindDependentElements());

						deleteAction = () => RemoveElement(testAssertion, SelectedTest.Assertions);
						selectedObject = testAssertion;
					}
					break;

				case "Assets":
					var testAsset = SelectedItem as ITestAsset;
					if (TestSuite != null && testAsset != null)
					{
						dependentElements.AddRange(testAsset.FindDependentElements());

						// Removing from Assets makes AssetsOnCollectionChanged call RemoveAsset,
						// which deletes the content file unless locked and takes the asset out of
						// its owning collection.
						deleteAction = () => RemoveElement(testAsset, Assets);
						selectedObject = testAsset;
					}
					break;
			}

			return deleteAction;
		}

		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not overly complex")]
		private void OnAddElementToTestSuiteMessage(AddElementToTestSuiteMessage message)
		{
			if (message == null || TestSuite == null || SelectedArea == null) return;

			// Adds the message's ready-made step, assertion or asset to the collection chosen by
			// the selected area. Missing selections leave the message unhandled.
			switch (SelectedArea)
			{
				case "GroupInitialization":
					if (SelectedTestGroup == null) break;
					SelectedTestGroup.GroupInitializationSteps.Add(message.Step);
					break;

				case "GroupTeardown":
					if (SelectedTestGroup == null) break;
					SelectedTestGroup.GroupTeardownSteps.Add(message.Step);
					break;

				case "GroupLevelTestInitialization":
					if (SelectedTestGroup == null) break;
					SelectedTestGroup.TestInitializationSteps.Add(message.Step);
					break;

				case "GroupLevelTestTeardown":
					if (SelectedTestGroup == null) break;
					SelectedTestGroup.TestTeardownSteps.Add(message.Step);
					break;

				case "TestInitialization":
					if (SelectedTest == null) break;
					SelectedTest.InitializationSteps.Add(message.Step);
					break;

				case "Steps":
					if (SelectedTest == null) break;
					// Adding to ExecutionTrackItems rather than the track directly lets the
					// collection handler insert the step into the current track.
					ExecutionTrackItems.Add(message.Step);
					break;

				case "TestTeardown":
					if (SelectedTest == null) break;
					SelectedTest.TeardownSteps.Add(message.Step);
					break;

				case "Assertions":
					if (SelectedTest == null) break;
					SelectedTest.Assertions.Add(message.Assertion);
					break;

				case "Assets":
					if (TestSuite != null)
					{
						// Added through Assets, so AssetsOnCollectionChanged copies it into the
						// selected item's asset collection.
						Assets.Add(message.Asset);
					}
					break;
			}
		}

		private void OnAddWizardToTestSuiteMessage(AddWizardToTestSuiteMessage message)
		{
			if (message == null || TestSuite == null)
			{
				return;
			}

			HandleTestModifierWizard(message.WizardFactory);
		}

		private void HandleTestModifierWizard(ITestSuiteWizardFactory wizardFactory)
		{
			var wizard = wizardFactory.CreateWizard() as ITestModifierWizard;
			if (wizard == null)
			{
				return;
			}

			// With no selected test, a temporary test named after the wizard and holding one track
			// is added to the effective group. It is removed again if the dialog is cancelled.
			var test = SelectedTest;
			bool newTest = false;
			if (test == null)
			{
				if (EffectiveSelectedGroup == null) // No test/group available to add wizard to.
				{
					return;
				}

				var newTestObject = new Test { Name = wizardFactory.Name, ExecutionTracks = { new TestExecutionTrack() } };
				EffectiveSelectedGroup.Tests.Add(newTestObject);
				newTest = true;

				test = newTestObject;
			}

			var wizardEditor = wizard.CreateEditor(TestSuite, EffectiveSelectedGroup, test);
			// A wizard without an editor modifies the test immediately. This path neither selects
			// the test nor revalidates the suite.
			if (wizardEditor == null)
			{
				wizard.ModifyTest(test);
				OnExecutionTrackChanged();
				return;
			}

			var dialogResult = new NewItemWizardDialog(wizardEditor, String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ShowTestModifierWizardDialog_Modify_test___0___with_template___1__, test.Name, wizardFactory.Name)).ShowVsDialog();
			if (!dialogResult.HasValue || !dialogResult.Value)
			{
				if (newTest)
				{
					EffectiveSelectedGroup.Tests.Remove(test);
				}

				return;
			}

			// After OK the test is modified and selected, the designer views are told to select
			// it, the steps are reloaded and the suite revalidated.
			wizard.ModifyTest(test);
			SelectedTest = test;
			Messenger.Default.Send(new SetDesignerSelectionsMessage(test, null), InstanceId);
			OnExecutionTrackChanged();
			TestSuite.Revalidate();
		}

		private void HandleTestWizard(ITestSuiteWizardFactory wizardFactory)
		{
			var selectedGroup = EffectiveSelectedGroup;
			bool newGroup = false;
			// With no group selected, a group named after the wizard is built with the suite's
			// asset path. It joins the suite only if the wizard completes.
			if (selectedGroup == null)
			{
				newGroup = true;

				selectedGroup = new TestGroup
				{
					Name = wizardFactory.Name,
				};
				selectedGroup.Assets.AssetPath = TestSuite.Assets.AssetPath;
			}

			bool ok = ShowTestSuiteModifierWizardDialog(wizardFactory, selectedGroup, Resources.TestSuiteDesignerViewModel_HandleTestWizard_test);
			if (ok)
			{
				if (newGroup)
				{
					TestSuite.TestGroups.Add(selectedGroup);
				}

				TestSuite.Revalidate();
			}
		}

		private ITestGroup EffectiveSelectedGroup
		{
			get
			{
				// Returns the selected group or, when a test is selected, its owning group;
				// otherwise null.
				var group = SelectedTreeItem as ITestGroup;
				if (group == null)
				{
					var test = SelectedTreeItem as ITest;
					if (test != null)
					{
						group = test.OwningGroup;
					}
				}

				return group;
			}
		}

		private void HandleTestWizardWithImplicitGroup(ITestSuiteWizardFactory wizardFactory)
		{
			// For wizards that generate both a group and test, the group name must match the test name
			var newGroup = new TestGroup { Name = wizardFactory.Name };
			// The implicit group copies the suite's asset path and joins the suite only when the
			// wizard completes.
			newGroup.Assets.AssetPath = TestSuite.Assets.AssetPath;

			bool ok = ShowTestSuiteModifierWizardDialog(wizardFactory, newGroup, Resources.TestSuiteDesignerViewModel_HandleTestWizard_test);
			if (ok)
			{
				TestSuite.TestGroups.Add(newGroup);
				TestSuite.Revalidate();
			}
		}

		private void HandleTestGroupWizard(ITestSuiteWizardFactory wizardFactory)
		{
			ShowTestSuiteModifierWizardDialog(wizardFactory, null, Resources.TestSuiteDesignerViewModel_HandleTestGroupWizard_group);

			// The suite is revalidated whether the wizard completed or not.
			TestSuite.Revalidate();
		}

		/// <summary>
		/// Shows a test suite modifier wizard to the user.
		/// </summary>
		/// <param name="wizardFactory">The <see cref="ITestSuiteWizardFactory"/> that builds the <see cref="ITestSuiteWizard"/>.</param>
		/// <param name="selectedGroup">The <see cref="ITestGroup"/> to use with the wizard.</param>
		/// <param name="itemNoun">The string description of the object being created with this wizard.</param>
		/// <returns><see langword="true"/> if the dialog resulting in successfully modifying the test suite;
		/// otherwise, <see langword="false"/>.</returns>
		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Cyclomatic complexity is acceptable")]
		private bool ShowTestSuiteModifierWizardDialog(ITestSuiteWizardFactory wizardFactory, ITestGroup selectedGroup, string itemNoun)
		{
			// Returns false when the factory's wizard is not a suite modifier or the dialog is
			// cancelled. A wizard without an editor modifies the suite at once and returns true.
			var wizard = wizardFactory.CreateWizard() as ITestSuiteModifierWizard;
			if (wizard == null)
			{
				return false;
			}

			var wizardEditor = wizard.CreateEditor(TestSuite, selectedGroup, null);
			if (wizardEditor == null)
			{
				wizard.ModifyTestSuite(TestSuite, selectedGroup);
				return true;
			}

			var dialogResult = new NewItemWizardDialog(wizardEditor, String.Format(CultureInfo.CurrentCulture, Resources.TestSuiteDesignerViewModel_ShowWizardDialog_New__0__from_template___1__, itemNoun, wizardFactory.Name)).ShowVsDialog();
			if (!dialogResult.HasValue || !dialogResult.Value)
			{
				return false;
			}

			wizard.ModifyTestSuite(TestSuite, selectedGroup);
			return true;
		}

		private void RemoveElement<T>(T element, ICollection<T> targetGroup) where T : ITestObject
		{
			if (element == null) return;
			// Parameter mappings for the element are cleared after it is removed.
			targetGroup.Remove(element);
			TestSuite.Parameters.ClearMappingsFor(element.UniqueId);
		}

		private static void CreateElementAndAdd<T>(IElementFactory<T> factory, ICollection<T> targetGroup) where T : INamedComponent
		{
			// A message without a factory for the current area adds nothing.
			if (factory == null) return;
			targetGroup.Add(factory.Create());
		}

		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex")]
		private void OnAddItemToTestSuiteMessage(AddItemToTestSuiteMessage message)
		{
			if (message == null || TestSuite == null || SelectedArea == null) return;

			// Like OnAddElementToTestSuiteMessage, but each item is built from the message's
			// factory. Assets are added straight into the selected item's model collection, and
			// CurrentTargetAssetsChanged then mirrors them into Assets.
			switch (SelectedArea)
			{
				case "GroupInitialization":
					if (SelectedTestGroup == null) break;
					CreateElementAndAdd(message.Step, SelectedTestGroup.GroupInitializationSteps);
					break;

				case "GroupTeardown":
					if (SelectedTestGroup == null) break;
					CreateElementAndAdd(message.Step, SelectedTestGroup.GroupTeardownSteps);
					break;

				case "GroupLevelTestInitialization":
					if (SelectedTestGroup == null) break;
					CreateElementAndAdd(message.Step, SelectedTestGroup.TestInitializationSteps);
					break;

				case "GroupLevelTestTeardown":
					if (SelectedTestGroup == null) break;
					CreateElementAndAdd(message.Step, SelectedTestGroup.TestTeardownSteps);
					break;

				case "TestInitialization":
					if (SelectedTest == null) break;
					CreateElementAndAdd(message.Step, SelectedTest.InitializationSteps);
					break;

				case "Steps":
					if (SelectedTest == null) break;
					CreateElementAndAdd(message.Step, ExecutionTrackItems);
					break;

				case "TestTeardown":
					if (SelectedTest == null) break;
					CreateElementAndAdd(message.Step, SelectedTest.TeardownSteps);
					break;

				case "Assertions":
					if (SelectedTest == null) break;
					CreateElementAndAdd(message.Assertion, SelectedTest.Assertions);
					break;

				case "Assets":
					if (_currentTargetAssetCollection != null)
						CreateElementAndAdd(message.Asset, _currentTargetAssetCollection);
					break;
			}
		}
	}
}
