// ReSharper disable once CheckNamespace
namespace GarbeNix.LegiTest.Core.Refactoring
{
    #region Using Directives

    using System;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Windows.Media;

    using GalaSoft.MvvmLight.Command;

    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.HostIntegration;
    using GarbeNix.LegiTest.Core.Properties;
    using GarbeNix.LegiTest.HostIntegration;
    using GarbeNix.LegiTest.HostIntegration.Models;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Helper;

    #endregion

    /// <summary>
    /// Dialog view model for choosing a pushed assertion from a tree fetched from the server.
    /// Initialize must be called after construction: it loads root objects, tries to reselect the
    /// given assertion, and otherwise selects the first root. Selecting a root fetches that root's
    /// tree. OK is enabled only while SelectedItem is non-null and passes ItemSelectionValidator.
    /// OK and Cancel end the dialog by setting DialogResult.
    /// </summary>
    [ComVisible(false)]
    public class PushedAssertSelectorDialogViewModel : MessengerViewModel
    {
        #region Constants

        private const string SelectedItemPropertyName = "SelectedItem";

        #endregion

        #region Fields

        private bool _isBusy;

        private readonly IDispatcher _dispatcher;

        private readonly ITestSuite _suite;

        /// <summary>
        /// Guid.Empty means there is no assertion to preselect.
        /// </summary>
        private readonly Guid _selectedAssertId;

        private bool _serverIsValidated;

        private string _serverFailureMessage;

        /// <summary>
        /// Created lazily by VerifyApiConnectivity and reused on later calls.
        /// </summary>
        private ILegiTestApiClient _apiClient;

        private TestObjectModel _selectedRootObject;

        private TreeItem _selectedItem;

        private Func<TreeItem, bool> _itemSelectionValidator;

        private bool? _dialogResult;

        #endregion

        [SuppressMessage(
            "Microsoft.Design", 
            "CA1054:UriParametersShouldNotBeStrings", 
            MessageId = "5#", 
            Justification = "The client methods accept a string parmeter.")]
        public PushedAssertSelectorDialogViewModel(
            Guid token, 
            IDispatcher dispatcher, 
            IExtendedDialogProvider dialogProvider, 
            string title, 
            string prompt, 
            ITestSuite suite, 
            Guid selectedAssertId)
            : base(token, dispatcher, dialogProvider)
        {
            if (suite == null)
            {
                throw new ArgumentNullException("suite");
            }

            // Title and prompt must both be non-blank. Whitespace-only values also throw
            // ArgumentNullException.
            if (string.IsNullOrWhiteSpace(title))
            {
                throw new ArgumentNullException("title");
            }

            if (string.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            this.Title = title;
            this.Prompt = string.IsNullOrEmpty(prompt) ? null : prompt;
            this._dispatcher = dispatcher;
            this._suite = suite;
            this._selectedAssertId = selectedAssertId;
            // By default every item is accepted.
            this._itemSelectionValidator = _ => true;

            this._serverIsValidated = false;
            this._serverFailureMessage = null;
            this._apiClient = null;

            this.RootObjects = new ObservableCollection<TestObjectModel>();
            this.RootItems = new ObservableCollection<TreeItem>();

            // OkValid serves as the CanExecute check for OK.
            this.OkCommand = new RelayCommand(this.OK, this.OkValid);
            this.CancelCommand = new RelayCommand(this.Cancel);
        }

        public bool IsBusy
        {
            get
            {
                return this._isBusy;
            }

            set
            {
                if (this._isBusy == value)
                {
                    return;
                }

                this._isBusy = value;
                this.RaisePropertyChanged("IsBusy");
            }
        }

        #region Public Properties

        public ObservableCollection<TestObjectModel> RootObjects { get; }

        public TestObjectModel SelectedRootObject
        {
            get
            {
                return this._selectedRootObject;
            }

            set
            {
                if (ReferenceEquals(this._selectedRootObject, value))
                {
                    return;
                }

                this._selectedRootObject = value;
                this.RaisePropertyChanged("SelectedRootObject");
                // A different root triggers an immediate tree fetch. Assigning the same reference
                // returns early and fetches nothing.
                this.FetchTree();
            }
        }

        public ObservableCollection<TreeItem> RootItems { get; }

        public TreeItem SelectedItem
        {
            get
            {
                return this._selectedItem;
            }

            set
            {
                if (ReferenceEquals(this._selectedItem, value))
                {
                    return;
                }

                this._selectedItem = value;
                this.RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        public bool ServerIsValidated
        {
            get
            {
                return this._serverIsValidated;
            }

            private set
            {
                if (this._serverIsValidated == value)
                {
                    return;
                }

                this._serverIsValidated = value;
                this.RaisePropertyChanged("ServerIsValidated");
            }
        }

        public string ServerFailureMessage
        {
            get
            {
                return this._serverFailureMessage;
            }

            private set
            {
                if (this._serverFailureMessage == value)
                {
                    return;
                }

                this._serverFailureMessage = value;
                this.RaisePropertyChanged("ServerFailureMessage");
            }
        }

        public string Title { get; private set; }

        public string Prompt { get; private set; }

        public RelayCommand OkCommand { get; private set; }

        public RelayCommand CancelCommand { get; private set; }
        
        [Localizable(false)]
        public bool? DialogResult
        {
            get
            {
                return this._dialogResult;
            }

            private set
            {
                if (this._dialogResult == value)
                {
                    return;
                }

                this._dialogResult = value;
                this.RaisePropertyChanged("DialogResult");
            }
        }

        public Func<TreeItem, bool> ItemSelectionValidator
        {
            get
            {
                return this._itemSelectionValidator;
            }

            set
            {
                // Null is rejected so that OkValid can call the validator without checking it.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                this._itemSelectionValidator = value;
            }
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// The order matters: TryReselectAssertion looks the root up in RootObjects, so the roots
        /// must be fetched first. Only when nothing was reselected does it fall back to the first
        /// root. If there are no roots, that fallback assigns null.
        /// </summary>
        public void Initialize()
        {
            this.FetchRootObjects();
            this.TryReselectAssertion();

            if (this.SelectedItem != null)
            {
                return;
            }

            this.SelectedRootObject = this.RootObjects.FirstOrDefault();
        }

        private void TryReselectAssertion()
        {
            if (this._selectedAssertId == Guid.Empty)
            {
                return;
            }

            // If the server cannot be reached, nothing is selected and Initialize falls back to
            // the first root.
            this.VerifyApiConnectivity();

            if (!this.ServerIsValidated)
            {
                return;
            }

            // The server reports which root the assertion belongs to. That root is then matched
            // against the fetched RootObjects through rootId.Matches.
            var rootId = this._apiClient.GetRootIdForObject(this._selectedAssertId);
            if (rootId == null)
            {
                return;
            }

            var rootObject = this.RootObjects.FirstOrDefault(rootId.Matches);
            if (rootObject == null)
            {
                return;
            }

            // Setting the root runs FetchTree, so RootItems holds this root's tree before the
            // search below.
            this.SelectedRootObject = rootObject;

            // Searches every node of every tree for the first one whose item is a TestObjectModel
            // with TestObjectUniqueId equal to the stored id. The selection then becomes that
            // node's first child holding a TestAssertModel, or null if it has none.
            var parentItem = this.RootItems
                                 .SelectMany(x => x.Flatten(i => i.Children))
                                 .FirstOrDefault(
                                     x =>
                                         {
                                             var tom = x.Item as TestObjectModel;
                                             if (tom == null)
                                             {
                                                 return false;
                                             }

                                             return tom.TestObjectUniqueId == this._selectedAssertId;
                                         });

            if (parentItem == null)
            {
                return;
            }

            this.SelectedItem = parentItem.Children.FirstOrDefault(x => x.Item is TestAssertModel);
        }

        /// <summary>
        /// The client is created only when the suite's ServerUrl is non-blank. With a blank URL the
        /// client stays null, so each later call checks again. Every call re-tests connectivity and
        /// updates ServerIsValidated and ServerFailureMessage, clearing the message on success.
        /// </summary>
        private void VerifyApiConnectivity()
        {
            if (this._apiClient == null)
            {
                if (string.IsNullOrWhiteSpace(this._suite.ServerUrl))
                {
                    this.ServerIsValidated = false;
                    this.ServerFailureMessage = Strings.PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_LegiTest_Server_url_is_empty_;
                    return;
                }

                this._apiClient = ApiClientFactory.Create(this._suite, false, this._dispatcher);
            }

            if (!this._apiClient.VerifyConnectivity())
            {
                this.ServerIsValidated = false;
                this.ServerFailureMessage = Strings.PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_Unable_to_connect_to_LegiTest_Server_;
                return;
            }

            this.ServerFailureMessage = null;
            this.ServerIsValidated = true;
        }

        private void FetchRootObjects()
        {
            this.VerifyApiConnectivity();
            if (!this.ServerIsValidated)
            {
                return;
            }

            // Roots are sorted by TestObjectName for display.
            var objects = this._apiClient.GetRootTestObjects()
                              .OrderBy(x => x.TestObjectName)
                              .ToList();

            // An empty result keeps whatever RootObjects already held.
            if (!objects.Any())
            {
                return;
            }

            this.RootObjects.Clear();

            foreach (var item in objects)
            {
                this.RootObjects.Add(item);
            }
        }

        private void FetchTree()
        {
            if (this.SelectedRootObject == null)
            {
                return;
            }

            this.VerifyApiConnectivity();
            if (!this.ServerIsValidated)
            {
                return;
            }

            var items = this._apiClient.GetPushedAssertTree(this.SelectedRootObject.TestObjectUniqueId)
                            .ToList();

            // An empty result clears the previous tree, since it belongs to another root.
            if (!items.Any())
            {
                this.RootItems.Clear();
                this.SelectedItem = null;
                return;
            }

            // A non-empty result also leaves SelectedItem as it was, even though the old nodes are
            // removed.
            this.RootItems.Clear();

            foreach (var item in items)
            {
                var treeItem = BuildTreeItem(item);
                // Prune receives a predicate matching nodes that hold no TestAssertModel and have
                // no children.
                treeItem.Prune(x => !(x.Item is TestAssertModel) && !x.Children.Any());
                this.RootItems.Add(treeItem);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds a node for the test object, adds child nodes recursively with their Parent set,
        /// and then adds at most one assertion node as the last child. Only the assertion with the
        /// highest Id is used: for asserts with Ids 3, 7 and 5, only 7 appears. Null Children or
        /// Asserts lists are skipped.
        /// </summary>
        private static TreeItem BuildTreeItem(TestObjectTreeItemModel item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            var treeItem = new TreeItem(
                item.TestObject.TestObjectName, 
                item.TestObject, 
                Enumerable.Empty<TreeItem>(), 
                Geometry.Empty);

            if (item.Children != null)
            {
                foreach (var child in item.Children)
                {
                    var childTreeItem = BuildTreeItem(child);
                    childTreeItem.Parent = treeItem;
                    treeItem.Children.Add(childTreeItem);
                }
            }

            if (item.Asserts != null)
            {
                var assert = item.Asserts.OrderByDescending(x => x.Id)
                                 .FirstOrDefault();

                if (assert != null)
                {
                    var assertTreeItem = BuildTreeItem(assert);
                    assertTreeItem.Parent = treeItem;
                    treeItem.Children.Add(assertTreeItem);
                }
            }

            return treeItem;
        }

        private static TreeItem BuildTreeItem(TestAssertModel assert)
        {
            // The label falls back to "Unknown Assert" when AssertName is blank, and appends the
            // short type name when ExpectedObjectType resolves. Example: "Check" with a resolved
            // type of System.Int32 gives "Check (Int32)".
            var assertName = string.IsNullOrWhiteSpace(assert.AssertName) ? "Unknown Assert" : assert.AssertName;
            var typeName = string.Empty;
            SerializationManager.Initialize();

            // With throwOnError set to false, an unresolvable name gives null instead of throwing,
            // and the label then shows the name alone.
            var type = Type.GetType(assert.ExpectedObjectType, false);
            if (type != null)
            {
                typeName = type.Name;
            }

            var text = string.IsNullOrWhiteSpace(typeName) ? assertName : $"{assertName} ({typeName})";

            return new TreeItem(text, assert, Enumerable.Empty<TreeItem>(), Geometry.Empty);
        }

        private bool OkValid()
        {
            // The validator is asked only when an item is selected.
            return this.SelectedItem != null && this._itemSelectionValidator(this.SelectedItem);
        }

        private void Cancel()
        {
            // DialogResult raises PropertyChanged only when its value actually changes.
            this.DialogResult = false;
        }

        private void OK()
        {
            this.DialogResult = true;
        }

        #endregion
    }
}
