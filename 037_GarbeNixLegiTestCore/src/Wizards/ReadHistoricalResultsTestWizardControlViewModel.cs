/*
 * Runs a multi-step wizard that picks one recorded assert value, from either the local test suite
 * or a remote server. It turns the user's choices into a ReadHistoricalResultsAction and a
 * ScalarComparisonAssertion. Load builds the local tree on the caller's thread and starts a
 * background chain: connectivity check, then the root object list, then the tree of the selected
 * root. Selecting a tree item or switching source rebuilds the default-value and comparison
 * resource lists, filtered by the assert's value type. Background work sets bound state only
 * through Dispatch and clears IsBusy in finally blocks. A forward validator for each wizard step
 * gates navigation.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Media;
using App.Validation;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.HostIntegration;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Refactoring;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using TestAssertModel = GarbeNix.LegiTest.HostIntegration.Models.TestAssertModel;
using TestObjectModel = GarbeNix.LegiTest.HostIntegration.Models.TestObjectModel;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Core.Wizards
{
    /// <summary>
    /// View model for navigating assert validation wizard.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class ReadHistoricalResultsTestWizardControlViewModel : WizardEditorViewModel<ReadHistoricalResultsTestWizardStep>
    {
        /// <summary>
        /// Path markup that ServerGeometry parses into a new Geometry on every access.
        /// </summary>
        private const string ServerGeometryData = "M36.414187,44.830948C34.983201,44.89085 33.821712,46.372555 33.821712,48.144661 33.821712,49.915668 34.983201,51.303673 36.414187,51.24387 37.846373,51.18507 39.007866,49.702065 39.007866,47.929859 39.007866,46.160454 37.846373,44.77235 36.414187,44.830948z M35.937592,37.899826C35.0326,37.936424 34.299605,38.873928 34.299605,39.994934 34.299605,41.114838 35.0326,41.991142 35.937592,41.954742 36.843883,41.91684 37.579476,40.979336 37.579476,39.859634 37.579476,38.739731 36.843883,37.862225 35.937592,37.899826z M2.6302376,36.638321L2.6302376,42.683743 8.0105543,45.10305 8.0105543,38.573029z M39.630259,23.177177L27.614764,23.526178 27.658965,28.610796 39.721357,28.072994z M3.89851,19.165564L2.6302376,23.216177 3.8385983,27.871292 6.3165245,27.871292 7.2839718,23.458477 6.3165245,19.165564z M27.658965,14.522248L27.658965,20.586069 44.463518,20.441568 44.463518,15.142051z M27.622564,5.8554902L27.622564,11.91934 44.463518,12.851643 44.463518,7.0729642z M23.576999,0L46.431,1.9049165 46.431,57.183792 23.576999,60.943001z M22.102,0L22.102,60.943001 0,48.699459 0,4.8073864z";
        /// <summary>
        /// Kept so that ApiClientFactory.Create can be given the dispatcher when the client is
        /// built on a background thread.
        /// </summary>
        private readonly IDispatcher _dispatcher;
        /// <summary>
        /// Becomes true only inside the dispatched success branch of ValidateServerTask; every
        /// failure path, including an empty or malformed URL, sets it back to false.
        /// </summary>
        private bool _canConnectToServer;
        private string _serverMessage;
        /// <summary>
        /// Decides which tree CreateHistoricalResultsAction, DetermineSelectedAssertValueType and
        /// IsAssertionSelected read from, so a selection in the other tree is ignored.
        /// </summary>
        private ReadHistoricalResultsSource _assertionSource;
        /// <summary>
        /// Stays null until connectivity is verified. FetchRootObjectsFromServer returns early
        /// while it is null, so a failed check ends the server chain there.
        /// </summary>
        private ILegiTestApiClient _apiClient;
        /// <summary>
        /// Assigning this through its property starts a fetch of that root's assertion tree.
        /// </summary>
        private TestObjectModel _selectedServerRootObject;
        private TreeItem _selectedServerTreeItem;
        private string _localMessage;
        private TreeItem _selectedLocalTreeItem;
        /// <summary>
        /// StartDate and EndDate are checked only in RunBetween mode. They are local times that
        /// CreateHistoricalResultsAction converts to UTC.
        /// </summary>
        private DateTime _startDate;
        private DateTime _endDate;
        /// <summary>
        /// Checked to be at least 1 only when the retrieval mode is PreviousRun; other modes copy
        /// it into the action unchecked.
        /// </summary>
        private int _numberOfRuns;
        /// <summary>
        /// Its Item is cast to HistoricalResultsMode wherever the mode is read.
        /// </summary>
        private EnumItemWrapper _selectedRetrievalMode;
        private PickableItem _selectedDefaultValueResource;
        private ComparableValueSource _selectedDefaultValueSource;
        /// <summary>
        /// Free text. ValidateSelectDefaultValuePage checks that it converts to the assert type,
        /// and the action stores it as a string.
        /// </summary>
        private string _defaultValue;
        private string _defaultValueResourceMessage;
        private PickableItem _selectedComparisonResource;
        private string _comparisonResourceMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadHistoricalResultsTestWizardControlViewModel" /> class.
        /// </summary>
        /// <param name="dispatcher">The UI thread dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider for showing dialogs.</param>
        /// <param name="targetSuite">The target suite in which to add the new assert validation action.</param>
        /// <param name="targetGroup">The target group.</param>
        /// <param name="targetTest">The target test in which to add the new assert validation action.</param>
        public ReadHistoricalResultsTestWizardControlViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest) : base(dispatcher, dialogProvider, targetSuite, targetGroup,targetTest)
        {
            // The base constructor has already run with these arguments before these checks
            // execute, because the base call comes first in C#.
            if (targetSuite == null)
            {
                throw new ArgumentNullException("targetSuite");
            }

            if (targetGroup == null)
            {
                throw new ArgumentNullException("targetGroup");
            }

            if (targetSuite == null)
            {
                throw new ArgumentNullException("targetTest");
            }

            _dispatcher = dispatcher;
            // Server state starts disconnected with an empty message; BuildServerAssertionTree
            // sets it once Load runs.
            _canConnectToServer = false;
            _serverMessage = String.Empty;
            // The field is set directly, so the AssertionSource setter and its RebuildResourceList
            // call do not run. That call would clear resource collections that are only created
            // below.
            _assertionSource = ReadHistoricalResultsSource.Local;
            // Casts each wrapper's Item and picks the one whose mode is LastRun. If none matches,
            // the ?? fallback still yields the LastRun wrapper.
            _selectedRetrievalMode = RetrievalModes.FirstOrDefault(x => (HistoricalResultsMode)x.Item == HistoricalResultsMode.LastRun) ?? ReadHistoricalResultsHelper.LastRunMode;
            _apiClient = null;
            _selectedServerRootObject = null;
            _numberOfRuns = 1;
            // A TimeSpan of (1, 0, 0, 0) is one day, so the default range covers the last 24 hours
            // up to construction time.
            _startDate = DateTime.Now.Subtract(new TimeSpan(1, 0, 0, 0));
            _endDate = DateTime.Now;

            // Each collection is created once here and exposed through a get-only property, so
            // later code clears and refills it instead of replacing it.
            LocalTree = new ObservableCollection<TreeItem>();
            ServerRootObjects = new ObservableCollection<TestObjectModel>();
            ServerTree = new ObservableCollection<TreeItem>();
            ComparisonResourceList = new ObservableCollection<PickableItem>();
            DefaultValueResourceList = new ObservableCollection<PickableItem>();

            // The command parameter becomes the new source through the private setter, so the view
            // can switch sources while outside code cannot set the property.
            ChangeAssertionSourceCommand = new RelayCommand<ReadHistoricalResultsSource>(x => AssertionSource = x);

            // Each validator receives a continuation. It shows an error dialog and returns when
            // its page is invalid, and calls the continuation only when the page passes.
            RegisterForwardValidator(ReadHistoricalResultsTestWizardStep.SelectAssertion, ValidateSelectAssertionPage);
            RegisterForwardValidator(ReadHistoricalResultsTestWizardStep.SelectRetrievalMode, ValidateSelectRetrievalModePage);
            RegisterForwardValidator(ReadHistoricalResultsTestWizardStep.SelectDefaultValue, ValidateSelectDefaultValuePage);
            RegisterForwardValidator(ReadHistoricalResultsTestWizardStep.SelectComparableResource, ValidateSelectComparisonResourcePage);
        }

        #region Public Properties

        /// <summary>
        /// Parses inline path markup into a new Geometry on each access; nothing is cached.
        /// </summary>
        public static Geometry TestSuiteGeometry
        {
            get
            {
                return Geometry.Parse("M24.525049,44.043999L35.277451,44.043999 40.655001,53.355549 35.277451,62.667002 24.525049,62.667002 19.149999,53.355549z M5.3750095,33.250998L16.12875,33.250998 21.505,42.562349 16.12875,51.875 5.3750095,51.875 0,42.562349z M43.849176,33.076998L54.601828,33.076998 59.978003,42.388399 54.601828,51.701 43.849176,51.701 38.473001,42.388399z M24.525048,22.108999L35.277451,22.108999 40.654999,31.420399 35.277451,40.731998 24.525048,40.731998 19.149999,31.420399z M43.849176,10.969L54.601828,10.969 59.978003,20.2799 54.601828,29.590999 43.849176,29.590999 38.473001,20.2799z M5.3750095,10.793999L16.12875,10.793999 21.505,20.10555 16.12875,29.417 5.3750095,29.417 0,20.10555z M24.52505,0L35.277451,0 40.655001,9.3126497 35.277451,18.624 24.52505,18.624 19.149999,9.3126497z");
            }
        }

        public static Geometry ServerGeometry
        {
            get
            {
                return Geometry.Parse(ServerGeometryData);
            }
        }

        /// <summary>
        /// An iterator, so each enumeration yields the same three helper wrappers in this fixed
        /// order. The constructor's LastRun lookup searches this sequence.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<EnumItemWrapper> RetrievalModes
        {
            get
            {
                yield return ReadHistoricalResultsHelper.LastRunMode;
                yield return ReadHistoricalResultsHelper.PreviousRunMode;
                yield return ReadHistoricalResultsHelper.RunBetweenMode;
                yield break;
            }
        }
        #endregion

        /// <summary>
        /// Gets a value indicating whether it is possible to connect to the server or not.
        /// </summary>
        public bool CanConnectToServer
        {
            get
            {
                return _canConnectToServer;
            }

            private set
            {
                // The same-value guard used by each setter in this class stops redundant change
                // notifications. For setters with side effects it also stops redundant fetches and
                // list rebuilds.
                if (_canConnectToServer == value)
                {
                    return;
                }

                _canConnectToServer = value;
                RaisePropertyChanged("CanConnectToServer");
            }
        }

        /// <summary>
        /// Gets a server message.
        /// </summary>
        public string ServerMessage
        {
            get
            {
                return _serverMessage;
            }

            private set
            {
                if (_serverMessage == value)
                {
                    return;
                }

                _serverMessage = value;
                RaisePropertyChanged("ServerMessage");
            }
        }

        /// <summary>
        /// Gets or sets the source for the retrieval of assertions.
        /// </summary>
        public ReadHistoricalResultsSource AssertionSource
        {
            get
            {
                return _assertionSource;
            }

            private set
            {
                if (_assertionSource == value)
                {
                    return;
                }

                _assertionSource = value;
                RaisePropertyChanged("AssertionSource");
                // Compatible resources depend on the active tree's selection. For example,
                // switching to Server with nothing selected there leaves both lists empty, even if
                // a local assert is selected.
                RebuildResourceList();
            }
        }

        /// <summary>
        /// Gets the root objects stored on the server.
        /// </summary>
        public ObservableCollection<TestObjectModel> ServerRootObjects { get; }

        /// <summary>
        /// Gets or sets the currently selected root object stored on the server.
        /// </summary>
        public TestObjectModel SelectedServerRootObject
        {
            get
            {
                return _selectedServerRootObject;
            }

            set
            {
                if (_selectedServerRootObject == value)
                {
                    return;
                }

                _selectedServerRootObject = value;
                RaisePropertyChanged("SelectedServerRootObject");
                // Starts an asynchronous fetch of the new root's tree. A null root only raises the
                // notification, because FetchAssertionTreeFromServer returns early. The old
                // ServerTree stays visible until the fetch's dispatched update replaces it.
                FetchAssertionTreeFromServer();
            }
        }

        /// <summary>
        /// Gets the tree of assertions from the server.
        /// </summary>
        public ObservableCollection<TreeItem> ServerTree { get; }

        /// <summary>
        /// Gets or sets the selected tree item.
        /// </summary>
        public TreeItem SelectedServerTreeItem
        {
            get
            {
                return _selectedServerTreeItem;
            }

            set
            {
                if (_selectedServerTreeItem == value)
                {
                    return;
                }

                _selectedServerTreeItem = value;
                RaisePropertyChanged("SelectedServerTreeItem");
                // Rebuilds even when the source is Local. IsAssertionSelected then judges by the
                // local selection, so the lists always follow the active source.
                RebuildResourceList();
            }
        }

        /// <summary>
        /// Gets the local tree of assertions.
        /// </summary>
        public ObservableCollection<TreeItem> LocalTree { get; }

        /// <summary>
        /// Gets or sets the selected tree item.
        /// </summary>
        public TreeItem SelectedLocalTreeItem
        {
            get
            {
                return _selectedLocalTreeItem;
            }

            set
            {
                if (_selectedLocalTreeItem == value)
                {
                    return;
                }

                _selectedLocalTreeItem = value;
                RaisePropertyChanged("SelectedLocalTreeItem");
                // Rebuilds the resource lists for the newly selected local node. Non-value nodes
                // such as the suite or an assertion leave the lists empty.
                RebuildResourceList();
            }
        }

        /// <summary>
        /// Gets or sets the error message shown at the bottom of the local assertion tree.
        /// </summary>
        public string LocalMessage
        {
            get
            {
                return _localMessage;
            }

            set
            {
                if (_localMessage == value)
                {
                    return;
                }

                _localMessage = value;
                RaisePropertyChanged("LocalMessage");
            }
        }

        /// <summary>
        /// Gets or sets the retrieval mode.
        /// </summary>
        public EnumItemWrapper SelectedRetrievalMode
        {
            get
            {
                return _selectedRetrievalMode;
            }
            set
            {
                if (_selectedRetrievalMode == value)
                {
                    return;
                }

                _selectedRetrievalMode = value;
                RaisePropertyChanged("SelectedRetrievalMode");
            }
        }

        /// <summary>
        /// Gets or sets the number of runs.
        /// </summary>
        public int NumberOfRuns
        {
            get
            {
                return _numberOfRuns;
            }

            set
            {
                if (_numberOfRuns == value)
                {
                    return;
                }

                _numberOfRuns = value;
                RaisePropertyChanged("NumberOfRuns");
            }
        }

        /// <summary>
        /// Gets or sets the start date.
        /// </summary>
        public DateTime StartDate
        {
            get
            {
                return _startDate;
            }

            set
            {
                if (_startDate == value)
                {
                    return;
                }

                _startDate = value;
                RaisePropertyChanged("StartDate");
            }
        }

        /// <summary>
        /// Gets or sets the end date.
        /// </summary>
        public DateTime EndDate
        {
            get
            {
                return _endDate;
            }

            set
            {
                if (_endDate == value)
                {
                    return;
                }

                _endDate = value;
                RaisePropertyChanged("EndDate");
            }
        }

        /// <summary>
        /// Gets or sets the default value source.
        /// </summary>
        public ComparableValueSource SelectedDefaultValueSource
        {
            get
            {
                return _selectedDefaultValueSource;
            }

            set
            {
                if (_selectedDefaultValueSource == value)
                {
                    return;
                }

                _selectedDefaultValueSource = value;
                RaisePropertyChanged("SelectedDefaultValueSource");
            }
        }

        /// <summary>
        /// Gets or sets the default value.
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return _defaultValue;
            }

            set
            {
                if (_defaultValue == value)
                {
                    return;
                }

                _defaultValue = value;
                RaisePropertyChanged("DefaultValue");
            }
        }

        /// <summary>
        /// Gets the list of resources available as a default value.
        /// </summary>
        public ObservableCollection<PickableItem> DefaultValueResourceList { get; }

        /// <summary>
        /// Gets or sets a message shown if no available resources.
        /// </summary>
        public string DefaultValueResourceMessage
        {
            get
            {
                return _defaultValueResourceMessage;
            }

            private set
            {
                if (_defaultValueResourceMessage == value)
                {
                    return;
                }

                _defaultValueResourceMessage = value;
                RaisePropertyChanged("DefaultValueResourceMessage");
            }
        }

        /// <summary>
        /// Gets or sets the selected resource for the resource default value.
        /// </summary>
        public PickableItem SelectedDefaultValueResource
        {
            get
            {
                return _selectedDefaultValueResource;
            }

            set
            {
                if (_selectedDefaultValueResource == value)
                {
                    return;
                }

                _selectedDefaultValueResource = value;
                RaisePropertyChanged("SelectedDefaultValueResource");
            }
        }

        /// <summary>
        /// Gets the list of available resources.
        /// </summary>
        public ObservableCollection<PickableItem> ComparisonResourceList { get; }

        /// <summary>
        /// Gets or sets a message regarding the list of available resources.
        /// </summary>
        public string ComparisonResourceMessage
        {
            get
            {
                return _comparisonResourceMessage;
            }

            set
            {
                if (_comparisonResourceMessage == value)
                {
                    return;
                }

                _comparisonResourceMessage = value;
                RaisePropertyChanged("ComparisonResourceMessage");
            }
        }

        /// <summary>
        /// Gets or sets the selected comparable resource.
        /// </summary>
        public PickableItem SelectedComparisonResource
        {
            get
            {
                return _selectedComparisonResource;
            }

            set
            {
                // Compares through the getter, which returns the backing field, so the guard works
                // like the field comparisons in the other setters.
                if (SelectedComparisonResource == value)
                {
                    return;
                }

                _selectedComparisonResource = value;
                RaisePropertyChanged("SelectedComparisonResource");
            }
        }

        /// <summary>
        /// Gets the change assertion source command.
        /// </summary>
        public RelayCommand<ReadHistoricalResultsSource> ChangeAssertionSourceCommand { get; private set; }

        #region Public Methods

        /// <summary>
        /// Triggers loading data.
        /// </summary>
        public void Load()
        {
            // The local tree is built synchronously. The server call only validates the URL and
            // starts background work before returning. LocalTree is not cleared here, so each call
            // appends another root.
            BuildLocalAssertionTree();
            BuildServerAssertionTree();
        }

        /// <summary>
        /// Create a historical results action from the current state of the wizard.
        /// </summary>
        /// <returns>A historical results action.</returns>
        public ReadHistoricalResultsAction CreateHistoricalResultsAction()
        {
            Guid assertGuid;
            string valueType;
            string assertDescriptiveName;
            ITestResource selectedDefaultValueResource;
            string defaultValueResourceKey;

            // Each branch fills the id, type name and display name from its own tree's selection,
            // and throws InvalidOperationException when that selection is not an assert node.
            if (AssertionSource == ReadHistoricalResultsSource.Local)
            {
                // Local leaves carry an ITestAssertValue. The action stores the owning assertion's
                // UniqueId, and the name reads "A (V)" for an assertion named A that emits a value
                // named V.
                var item = SelectedLocalTreeItem != null ? SelectedLocalTreeItem.Item as ITestAssertValue : null;
                if (item == null)
                {
                    throw new InvalidOperationException("Selected assertion source was invalid.");
                }

                assertGuid = item.AssociatedAssertion.UniqueId;
                valueType = item.TypeName;
                assertDescriptiveName = String.Format(CultureInfo.CurrentCulture, "{0} ({1})", item.AssociatedAssertion.Name, item.DescriptiveName);
            }
            else
            {
                var item = SelectedServerTreeItem != null ? SelectedServerTreeItem.Item as TestAssertModel : null;
                if (item == null)
                {
                    throw new InvalidOperationException("Selected assertion source was invalid.");
                }

                // Server assert leaves get Parent set in BuildTreeItem to the node of the test
                // object that owns them. That object's id and name identify the assertion, and the
                // assert model supplies only the expected type.
                var parentModel = SelectedServerTreeItem.Parent != null ? SelectedServerTreeItem.Parent.Item as TestObjectModel : null;
                if (parentModel == null)
                {
                    throw new InvalidOperationException("Selected assertion source was invalid.");
                }

                assertGuid = parentModel.TestObjectUniqueId;
                valueType = item.ExpectedObjectType;
                assertDescriptiveName = parentModel.TestObjectName;
            }

            // Without a selected default value resource, the key is an empty string rather than
            // null.
            selectedDefaultValueResource = SelectedDefaultValueResource == null ? null : SelectedDefaultValueResource.Item as ITestResource;
            defaultValueResourceKey = selectedDefaultValueResource == null ? String.Empty : selectedDefaultValueResource.ResourceKey;

            // Every retrieval setting is copied whatever the mode. Dates go to UTC and are
            // formatted with the invariant culture, so the stored strings do not depend on the
            // user's culture. The result is published under a fixed resource key.
            return new ReadHistoricalResultsAction
            {
                AssertUniqueId = assertGuid,
                AssertValueTypeName = valueType,
                AssertionName = assertDescriptiveName,
                RetrievalMode = (HistoricalResultsMode)SelectedRetrievalMode.Item,
                NumberOfRuns = NumberOfRuns,
                StartDate = StartDate.ToUniversalTime().ToString(CultureInfo.InvariantCulture),
                EndDate = EndDate.ToUniversalTime().ToString(CultureInfo.InvariantCulture),
                DefaultValueSource = SelectedDefaultValueSource,
                DefaultResultValue = DefaultValue,
                DefaultValueResourceKey = defaultValueResourceKey,
                TargetResourceKey = "ReadHistoricalResultsAction_Result",
            };
        }

        /// <summary>
        /// Creates a scalar comparison assertion based upon the state of the wizard.
        /// </summary>
        /// <returns>A scalar comparison assertion.</returns>
        public ScalarComparisonAssertion CreateScalarComparison()
        {
            // The comparison type comes from the resolved assert value type, which is
            // typeof(object) when the type name cannot be resolved. The comparable value always
            // comes from a resource, with an empty key when none is selected.
            var assertValueType = DetermineSelectedAssertValueType();
            var selectedResource = SelectedComparisonResource == null ? null : SelectedComparisonResource.Item as ITestResource;
            var selectedResourceKey = selectedResource == null ? String.Empty : selectedResource.ResourceKey;

            return new ScalarComparisonAssertion
            {
                ComparableValueSource = ComparableValueSource.Resource,
                ComparableResourceKey = selectedResourceKey,
                ComparisonType = ScalarComparisonAssertion.GetComparisonType(assertValueType),
            };
        }

        /// <summary>
        /// Determines the type of the selected assert depending on the assertion source.
        /// </summary>
        /// <returns>The anticipated type of the selected assert. <code>typeof(object)</code> is returned if unknown.</returns>
        public Type DetermineSelectedAssertValueType()
        {
            // Type.GetType with a plain name only searches the calling assembly and the core
            // library. For example, "System.Int32" resolves, but an unqualified type from another
            // assembly, or an unknown name, returns null and falls back to typeof(object).
            switch (AssertionSource)
            {
                case ReadHistoricalResultsSource.Local:
                    // The as cast yields null for suite, group or assertion nodes, so those fall
                    // through to the typeof(object) result.
                    var assert = SelectedLocalTreeItem.Item as ITestAssertValue;
                    if (assert != null)
                    {
                        return Type.GetType(assert.TypeName) ?? typeof(object);
                    }

                    break;

                case ReadHistoricalResultsSource.Server:
                    // An object node in the server tree is not a TestAssertModel, so selecting one
                    // also ends in typeof(object).
                    var asserts = SelectedServerTreeItem.Item as TestAssertModel;
                    if (asserts != null)
                    {
                        return Type.GetType(asserts.ExpectedObjectType) ?? typeof(object);
                    }

                    break;
            }

            return typeof(object);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Builds the local assertion tree.
        /// </summary>
        private void BuildLocalAssertionTree()
        {
            // The root wraps the whole target suite. The Prune callback adds one leaf for each
            // emitted assert value under every assertion node, and returns true only for assertion
            // nodes that ended up with no leaves.
            var root = new TreeItem(TargetSuite, true, false);
            root.Prune(
                x =>
                {
                    var assertionItem = x.Item as ITestAssertion;
                    if (assertionItem == null)
                    {
                        return false;
                    }

                    // Each leaf holds the ITestAssertValue itself as its Item, which
                    // CreateHistoricalResultsAction and IsAssertionSelected cast back. Leaves have
                    // no children and an empty geometry.
                    assertionItem.EmittedAssertValues.Select(value => new TreeItem(value.DescriptiveName, value, Enumerable.Empty<TreeItem>(), Geometry.Empty)).Each(x.Children.Add);
                    return !x.Children.Any();
                });

            // If nothing remains under the root, the view shows the message and LocalTree stays
            // empty; otherwise the single suite root is added.
            if (!root.Children.Any())
            {
                LocalMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildLocalAssetionTree_No_assertions_available_in_test_suite_;
            }
            else
            {
                LocalTree.Add(root);
            }
        }

        /// <summary>
        /// Builds the server assertion tree.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Uri", Justification = "Used to verify acceptable format.")]
        [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "uri", Justification = "Used to verify acceptable format.")]
        private void BuildServerAssertionTree()
        {
            // An empty URL stops here before any background work starts, so IsBusy is never set
            // and no fetch chain runs.
            if (String.IsNullOrEmpty(TargetSuite.EffectiveServerUrl))
            {
                CanConnectToServer = false;
                ServerMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateServer_LegiTest_Server_url_is_empty__Please_provide_a_server_url_in_your_test_suite_configuration_;
                return;
            }

            // The constructor serves only as a format check and the instance is discarded.
            // Relative or malformed text, such as a bare host name without a scheme, throws
            // UriFormatException.
            try
            {
                var uri = new Uri(TargetSuite.EffectiveServerUrl);
            }
            catch (UriFormatException)
            {
                CanConnectToServer = false;
                ServerMessage = String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateServer___0___is_not_a_valid_server_url_, TargetSuite.EffectiveServerUrl);
                return;
            }

            // Set on the calling thread before the task starts; ValidateServerTask clears it in
            // its finally block through Dispatch.
            IsBusy = true;

            // The continuation has no options, so it runs after validation whatever the outcome.
            // FetchRootObjectsFromServer then decides by checking whether _apiClient was set.
            Task.Factory.StartNew(ValidateServerTask).ContinueWith(x =>
            {
                FetchRootObjectsFromServer();
            });
        }

        /// <summary>
        /// Task method for validating connection to server.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to suppress anything and report error.")]
        private void ValidateServerTask()
        {
            try
            {
                // The client is created and connectivity is checked on the background thread, off
                // the UI thread.
                var api = ApiClientFactory.Create(TargetSuite.EffectiveServerUrl, false, _dispatcher, TargetSuite.UniqueId);
                var success = api.VerifyConnectivity();

                // Bound properties change only inside Dispatch. The client is stored only on
                // success, so later fetch steps find null after a failed check.
                Dispatch(() =>
                {
                    if (success)
                    {
                        CanConnectToServer = true;
                        ServerMessage = String.Empty;
                        _apiClient = api;
                    }
                    else
                    {
                        CanConnectToServer = false;
                        ServerMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_connectivity_to_LegiTest_Server__Please_check_your_test_suite_configuration_and_ensure_that_LegiTest_Server_is_running_;
                    }
                });
            }
            catch (Exception ex)
            {
                // Any exception from creating the client or checking connectivity is reported with
                // its message instead of propagating out of the task.
                Dispatch(() =>
                {
                    CanConnectToServer = false;
                    ServerMessage = String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_connectivity_to_LegiTest_Server___0_, ex.Message);
                });
            }
            finally
            {
                // Runs on every path, so the busy flag set by BuildServerAssertionTree is always
                // cleared.
                Dispatch(() =>
                {
                    IsBusy = false;
                });
            }
        }

        /// <summary>
        /// Fetches the root objects from the server.
        /// </summary>
        private void FetchRootObjectsFromServer()
        {
            // Without a verified client there is nothing to fetch, and IsBusy is left unchanged.
            if (_apiClient == null)
            {
                return;
            }

            IsBusy = true;
            Task.Factory.StartNew(FetchRootObjectsFromServerTask);
        }

        /// <summary>
        /// Task method for fetching root objects from the server.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to suppress anything and report error.")]
        private void FetchRootObjectsFromServerTask()
        {
            try
            {
                // The list is materialised and sorted by name on the background thread, so the
                // dispatched closure works on a fixed list.
                var rootObjects = _apiClient.GetRootTestObjects().OrderBy(x => x.TestObjectName).ToList();

                Dispatch(() =>
                {
                    // When the list is empty, the old root list is kept and only the message
                    // changes. Otherwise the list is replaced and the first root is selected,
                    // which starts the assertion-tree fetch. If that root is already selected, the
                    // setter guard skips the fetch.
                    if (rootObjects.Any())
                    {
                        ServerRootObjects.Clear();
                        rootObjects.Each(ServerRootObjects.Add);
                        SelectedServerRootObject = ServerRootObjects.FirstOrDefault();
                        ServerMessage = string.Empty;
                    }
                    else
                    {
                        ServerMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_No_assertions_available_from_LegiTest_Server_;
                    }
                });
            }
            catch (Exception ex)
            {
                Dispatch(() =>
                {
                    ServerMessage = String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_An_error_occurred_while_fetching_assertions___0_, ex.Message);
                });
            }
            finally
            {
                Dispatch(() =>
                {
                    IsBusy = false;
                });
            }
        }

        /// <summary>
        /// Fetches the assertion tree from server.
        /// </summary>
        private void FetchAssertionTreeFromServer()
        {
            // No selected root means nothing to fetch, so IsBusy is left unchanged.
            if (SelectedServerRootObject == null)
            {
                return;
            }

            IsBusy = true;
            Task.Factory.StartNew(FetchAssertionTreeFromServerTask);
        }

        /// <summary>
        /// Task method for fetching assertion tree from server.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to suppress anything and report error.")]
        private void FetchAssertionTreeFromServerTask()
        {
            try
            {
                // SelectedServerRootObject is read when the task runs, not when it was scheduled.
                var rootItems = _apiClient.GetPushedAssertTree(SelectedServerRootObject.TestObjectUniqueId).ToList();

                Dispatch(() =>
                {
                    if (rootItems.Any())
                    {
                        // Each returned root is converted recursively. The Prune predicate marks
                        // nodes that are neither assert leaves nor have any children.
                        ServerTree.Clear();

                        foreach (var t in rootItems)
                        {
                            var root = BuildTreeItem(t);
                            root.Prune(x => !(x.Item is TestAssertModel) && !x.Children.Any());
                            ServerTree.Add(root);
                        }
                    }
                    else
                    {
                        // The previous root's tree is cleared, since its assertions belong to another root.
                        ServerTree.Clear();
                        // Clearing the selection goes through the setter, which calls
                        // RebuildResourceList and so empties both resource lists.
                        SelectedServerTreeItem = null;
                        Dispatch(() =>
                        {
                            ServerMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_No_assertions_available_from_LegiTest_Server_;
                        });
                    }
                });
            }
            catch (Exception ex)
            {
                Dispatch(() =>
                {
                    ServerMessage = String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsTestWizardControlViewModel_FetchAssertionTreeFromServerTask_An_error_occurred_while_fetching_assertions___0_, ex.Message);
                });
            }
            finally
            {
                Dispatch(() =>
                {
                    IsBusy = false;
                });
            }
        }

        /// <summary>
        /// Helper method for creating a tree item (including children) from the given test object.
        /// </summary>
        /// <param name="item">A remote object.</param>
        /// <returns>A tree item.</returns>
        private static TreeItem BuildTreeItem(TestObjectTreeItemModel item)
        {
            // Recursion only passes non-null children, so this check guards the top-level call
            // from FetchAssertionTreeFromServerTask.
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            // The node's Item is the TestObjectModel; the assert leaf below reads it back through
            // Parent.
            var treeItem = new TreeItem(item.TestObject.TestObjectName, item.TestObject, Enumerable.Empty<TreeItem>(), Geometry.Empty);

            if (item.Children != null)
            {
                foreach (var child in item.Children)
                {
                    var childNode = BuildTreeItem(child);
                    // CreateHistoricalResultsAction depends on Parent being set here to reach a
                    // node's owning object.
                    childNode.Parent = treeItem;
                    treeItem.Children.Add(childNode);
                }
            }

            if (item.Asserts != null)
            {
                // Only the assert with the highest Id becomes a leaf. For example, asserts with
                // Ids 3, 7 and 5 give one leaf for Id 7, and an empty list gives none.
                var lastAssert = item.Asserts.OrderByDescending(x => x.Id).FirstOrDefault();
                if (lastAssert != null)
                {
                    var treeChild = BuildTreeItem(lastAssert);
                    treeChild.Parent = treeItem;
                    treeItem.Children.Add(treeChild);
                }
            }

            return treeItem;
        }

        /// <summary>
        /// Helper method for creating a tree item from the given test object.
        /// </summary>
        /// <param name="assert">A remote object.</param>
        /// <returns>A tree item.</returns>
        private static TreeItem BuildTreeItem(TestAssertModel assert)
        {
            // A blank name falls back to a localized placeholder. If the expected type resolves,
            // its short name is appended, so name "Total" with type "System.Int32" displays "Total
            // (Int32)". An unresolved type shows the name alone.
            var assertName = String.IsNullOrWhiteSpace(assert.AssertName) ? Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildTreeItem_Unknown_Assert : assert.AssertName;
            var valueTypeName = String.Empty;

            var valueType = Type.GetType(assert.ExpectedObjectType);
            if (valueType != null)
            {
                valueTypeName = valueType.Name;
            }

            return new TreeItem(String.IsNullOrWhiteSpace(valueTypeName) ? assertName : String.Format(CultureInfo.CurrentCulture, "{0} ({1})", assertName, valueTypeName), assert, Enumerable.Empty<TreeItem>(), Geometry.Empty);
        }

        /// <summary>
        /// Helper method for rebuilding the resources based on the selected assert.
        /// </summary>
        private void RebuildResourceList()
        {
            // Lists and messages are reset before the selection check, so entries from an earlier
            // selection never survive. The selected resource properties are not reset here.
            DefaultValueResourceList.Clear();
            ComparisonResourceList.Clear();
            DefaultValueResourceMessage = string.Empty;
            ComparisonResourceMessage = string.Empty;

            if (!IsAssertionSelected())
            {
                return;
            }

            BuildResourceLists();
        }

        /// <summary>
        /// Determines whether an assertion is currently selected.
        /// </summary>
        /// <returns><code>true</code> if an assertion is currently selected; otherwise <code>false</code>.</returns>
        private bool IsAssertionSelected()
        {
            // Only the tree matching the current source counts, and the selected node must be a
            // value leaf of that tree.
            switch (AssertionSource)
            {
                case ReadHistoricalResultsSource.Local:
                    if (SelectedLocalTreeItem != null && SelectedLocalTreeItem.Item is ITestAssertValue)
                    {
                        return true;
                    }

                    break;

                case ReadHistoricalResultsSource.Server:
                    if (SelectedServerTreeItem != null && SelectedServerTreeItem.Item is TestAssertModel)
                    {
                        return true;
                    }

                    break;
            }

            return false;
        }

        /// <summary>
        /// Helper method for building the comparison and default value resource lists.
        /// </summary>
        private void BuildResourceLists()
        {
            // Resources are gathered from the target test, so without one both lists stay empty
            // and show the same message.
            if (TargetTest == null)
            {
                DefaultValueResourceMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resources_available_;
                ComparisonResourceMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resources_available_;
                return;
            }

            // This type filters both lists. A typeof(object) fallback accepts every resource whose
            // type name resolves, since any type is assignable to object.
            var assertType = DetermineSelectedAssertValueType();

            // Build compatible comparison resources.
            BuildCompatibleComparisonResources(assertType);

            // Build compatible default value resources.
            BuildCompatibleDefaultValueResources(assertType);
        }

        /// <summary>
        /// Builds the resource list of comparable sources.
        /// </summary>
        /// <param name="assertValueType">Type of the assert.</param>
        private void BuildCompatibleComparisonResources(Type assertValueType)
        {
            // A placeholder assertion is added to the test temporarily, so that the resources
            // visible from the assertion stage can be queried from it. It is removed right after.
            var comparableValue = new PlaceholderAssertion();
            TargetTest.Assertions.Add(comparableValue);

            // The comparer drops duplicates before filtering.
            var resources = comparableValue.GetAvailableTestResources().Distinct(new TestResourceEqualityComparer());
            TargetTest.Assertions.Remove(comparableValue);

            var compatibleResources = resources.Where(resource =>
            {
                // Resources whose type names cannot be resolved are dropped. An Int32 assert
                // accepts Int32 resources but not String ones.
                var resourceType = Type.GetType(resource.TypeName);
                if (resourceType == null)
                {
                    return false;
                }

                return assertValueType.IsAssignableFrom(resourceType);
            }).ToList();

            // The list was cleared in RebuildResourceList, so it stays empty and only the message
            // is shown.
            if (!compatibleResources.Any())
            {
                ComparisonResourceMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resources_available_;
                return;
            }

            // Each entry keeps the resource as its Item, which CreateScalarComparison casts back
            // to ITestResource to read its key.
            compatibleResources
                .Select(x => new PickableItem(x.ToString(), x.GetDescriptivePath(), x))
                .Each(ComparisonResourceList.Add);
        }

        /// <summary>
        /// Builds the resource list of default value sources.
        /// </summary>
        /// <param name="assertValueType">Type of the assert.</param>
        private void BuildCompatibleDefaultValueResources(Type assertValueType)
        {
            // Keep track of the still-set bool so we don't remove from the collection if we should not have added.
            var defaultValue = new PlaceholderTestStep();
            // True only when a new track is created below, so only that track is removed again and
            // existing tracks are left as they were.
            var pruned = false;

            // The placeholder step goes into the first track that has no steps. A new track is
            // added only when every existing track has steps.
            ITestExecutionTrack track = TargetTest.ExecutionTracks.FirstOrDefault(x => !x.Steps.Any());

            if (track == null)
            {
                track = new TestExecutionTrack();
                TargetTest.ExecutionTracks.Add(track);
                pruned = true;
            }

            // The placeholder is added, queried for the resources visible at that position, and
            // then removed.
            track.Steps.Add(defaultValue);

            var resources = defaultValue.GetAvailableTestResources().Distinct(new TestResourceEqualityComparer());
            track.Steps.Remove(defaultValue);

            if (pruned)
            {
                TargetTest.ExecutionTracks.Remove(track);
            }

            // The same filter as the comparison list: resources must have a resolvable type name
            // assignable to the assert type.
            var compatibleResources = resources.Where(resource =>
            {
                var resourceType = Type.GetType(resource.TypeName);
                if (resourceType == null)
                {
                    return false;
                }

                return assertValueType.IsAssignableFrom(resourceType);
            }).ToList();

            // With no match, the message is shown and the list stays empty from the earlier clear.
            if (!compatibleResources.Any())
            {
                DefaultValueResourceMessage = Strings.ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resources_available_;
                return;
            }

            compatibleResources
                .Select(x => new PickableItem(x.ToString(), x.GetDescriptivePath(), x))
                .Each(DefaultValueResourceList.Add);
        }
        #endregion

        #region Validation

        /// <summary>
        /// Validates that an assert was selected before moving to the next page of the wizard
        /// </summary>
        /// <param name="onComplete">Method to call when validation passes.</param>
        private void ValidateSelectAssertionPage(Action onComplete)
        {
            // Uses the same check as resource rebuilding, so a non-value node or a selection in
            // the inactive tree blocks moving forward.
            if (!IsAssertionSelected())
            {
                DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_No_assertion_selected_, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_Please_select_an_assertion_);
                return;
            }

            onComplete.Raise();
        }

        /// <summary>
        /// Validates the selected retrieval mode before moving to the next page of the wizard.
        /// </summary>
        /// <param name="onComplete">Method to call when validation passes.</param>
        private void ValidateSelectRetrievalModePage(Action onComplete)
        {
            // LastRun needs no extra input and goes straight to the continuation.
            switch ((HistoricalResultsMode)SelectedRetrievalMode.Item)
            {
                case HistoricalResultsMode.PreviousRun:
                    if (NumberOfRuns < 1)
                    {
                        DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Number_of_runs_is_invalid_, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Please_select_a_value_greater_than_or_equal_to_1_);
                        return;
                    }

                    break;
                case HistoricalResultsMode.RunBetween:
                    // Equal instants count as invalid, because the start must be strictly earlier
                    // than the end.
                    if (StartDate >= EndDate)
                    {
                        DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_range_is_invalid_, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_date_must_come_before_end_date_);
                        return;
                    }

                    // Checked after the ordering test. For example, a range from tomorrow to the
                    // day after passes the first check but fails this one.
                    if (StartDate >= DateTime.Now)
                    {
                        DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_range_is_invalid, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_date_must_be_in_the_past);
                        return;
                    }
                    
                    break;
            }

            onComplete.Raise();
        }

        /// <summary>
        /// Validates the selected default value.
        /// </summary>
        /// <param name="onComplete">Method to call when validation passes.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to suppress anything and report error.")]
        private void ValidateSelectDefaultValuePage(Action onComplete)
        {
            // Validate constant default value.
            if (SelectedDefaultValueSource == ComparableValueSource.StaticValue && !String.IsNullOrWhiteSpace(DefaultValue))
            {
                // Conversion is checked only for StaticValue with non-blank text. A blank value,
                // or any other source, passes straight to the continuation.
                var type = DetermineSelectedAssertValueType();
                if (type == null)
                {
                    DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Unable_to_determine_type_for_selected_assertion_, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Please_select_another_assertion_);
                    return;
                }

                try
                {
                    // The converted result is discarded; only whether conversion throws matters.
                    TypeDescriptor.GetConverter(type).ConvertFromString(DefaultValue);
                }
                catch (InvalidCastException)
                {
                    // The three specific exception types share a message without details. The
                    // general catch below adds the exception message as a third format argument.
                    DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_value_is_invalid, String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultValue, type));
                    return;
                }
                catch (OverflowException)
                {
                    DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_value_is_invalid, String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultValue, type));
                    return;
                }
                catch (NotSupportedException)
                {
                    DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_value_is_invalid, String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultValue, type));
                    return;
                }
                catch (Exception ex)
                {
                    DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_value_is_invalid, String.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1_____2_, DefaultValue, type, ex.Message));
                    return;
                }
            }

            // Reached when the static value converted, or when no conversion check applied.
            onComplete.Raise();
        }
        
        /// <summary>
        /// Validates the selected comparison resource.
        /// </summary>
        /// <param name="onComplete">Method to call on validation success.</param>
        private void ValidateSelectComparisonResourcePage(Action onComplete)
        {
            // A comparison resource is required. This is the only step that blocks on a missing
            // resource; a default value resource is optional.
            if (SelectedComparisonResource == null)
            {
                DialogProvider.ShowError(Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_No_comparable_resource_selected_, Strings.ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_Please_select_a_comparable_resource__If_there_are_none_available__please_create_one_and_try_again_);
                return;
            }

            onComplete.Raise();
        }
        #endregion
    }
}
