namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Text;
    using System.Windows.Controls;
    using System.Windows.Data;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Messages;
    using GarbeNix.CarbonFramework.ExpressionEval;
    using GarbeNix.CarbonFramework.UI.Enums;
    using GarbeNix.CarbonFramework.UI.Messages;
    using GarbeNix.CarbonFramework.UI.Properties;
    using GarbeNix.CarbonFramework.UI.Wrappers;
    using GarbeNix.UI.Sql.ViewModels;
    using Telerik.Windows.Data;

    /// <summary>
    /// A view model for path builder dialog.
    /// </summary>
    public class PathBuilderViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// The <see cref="PathBuilderViewModel.AppliesTo"/> property name.
        /// </summary>
        public const string AppliesToPropertyName = "AppliesTo";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.LoadCarbonTree"/> property name.
        /// </summary>
        public const string LoadCarbonTreePropertyName = "LoadCarbonTree";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.PathSelector"/> property name.
        /// </summary>
        public const string PathSelectorPropertyName = "PathSelector";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.RequestedObjectTypes"/> property name.
        /// </summary>
        public const string RequestedObjectTypesString = "RequestedObjectTypes";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.SelectedObjectTypes"/> property name.
        /// </summary>
        public const string SelectedObjectTypesPropertyName = "SelectedObjectTypes";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.AbsolutePathMode"/> property name.
        /// </summary>
        private const string AbsolutePathModePropertyName = "AbsolutePathMode";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.BrowserCurrentNode"/> property name.
        /// </summary>
        private const string BrowserCurrentNodePropertyName = "BrowserCurrentNode";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.CurrentObjectSelectorMode"/> property name.
        /// </summary>
        private const string CurrentObjectSelectorModePropertyName = "CurrentObjectSelectorMode";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.CurrentObjectSelector"/> property name.
        /// </summary>
        private const string CurrentObjectSelectorPropertyName = "CurrentObjectSelector";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.CurrentPathSelector"/> property name.
        /// </summary>
        private const string CurrentPathSelectorPropertyName = "CurrentPathSelector";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.CurrentPropertyFilter"/> property name.
        /// </summary>
        private const string CurrentPropertyFilterPropertyName = "CurrentPropertyFilter";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.IsLoaded"/> property name.
        /// </summary>
        private const string IsLoadedPropertyName = "IsLoaded";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.IsPathSelectorValid"/> property name.
        /// </summary>
        private const string IsPathSelectorValidPropertyName = "IsPathSelectorValid";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.IsPreviewVisible"/> property name.
        /// </summary>
        private const string IsPreviewVisiblePropertyName = "IsPreviewVisible";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.ObjectTypes"/> property name.
        /// </summary>
        private const string ObjectTypesPropertyName = "ObjectTypes";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.PreviewCurrentItem"/> property name.
        /// </summary>
        private const string PreviewCurrentItemPropertyName = "PreviewCurrentItem";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.PreviewItems"/> property name.
        /// </summary>
        private const string PreviewItemsPropertyName = "PreviewItems";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.RootsAvailable"/> property name.
        /// </summary>
        private const string RootsAvailablePropertyName = "RootsAvailable";

        /// <summary>
        /// The <see cref="PathBuilderViewModel.TypeSelectionMode"/> property name.
        /// </summary>
        private const string TypeSelectionModePropertyName = "TypeSelectionMode";

        /// <summary>
        /// The absolute path mode.
        /// </summary>
        private bool _absolutePathMode;

        /// <summary>
        /// The applies to compatibility group GUID.
        /// </summary>
        private Guid _appliesTo;

        /// <summary>
        /// The browser current node.
        /// </summary>
        private PathBuilderObjectNodeModel _browserCurrentNode;

        /// <summary>
        /// The carbon tree root items.
        /// </summary>
        private IList<ICarbonObjectRoot> _carbonTreeRootItems;

        /// <summary>
        /// The current object selector.
        /// </summary>
        private string _currentObjectSelector;

        /// <summary>
        /// The current object selector mode.
        /// </summary>
        private ObjectSelectorMode _currentObjectSelectorMode;

        /// <summary>
        /// The current path selector.
        /// </summary>
        private string _currentPathSelector;

        /// <summary>
        /// The current property filter.
        /// </summary>
        private string _currentPropertyFilter;

        /// <summary>
        /// The filter text.
        /// </summary>
        private string _filterText;

        /// <summary>
        /// The path tree seeding enabled flag.
        /// </summary>
        private bool _pathSeedingEnabled = true;

        /// <summary>
        /// Is the path returned a valid path query.
        /// </summary>
        private bool _isPathSelectorValid;

        /// <summary>
        /// Is the preview window visible.
        /// </summary>
        private bool _isPreviewVisible;

        /// <summary>
        /// The load carbon tree delegate.
        /// </summary>
        private Func<IList<ICarbonObjectRoot>> _loadCarbonTree;

        /// <summary>
        /// The object types gathered from the Carbon object tree.
        /// </summary>
        private ObservableCollection<string> _objectTypes;

        /// <summary>
        /// The path tree seed.
        /// </summary>
        private string _pathSelector;

        /// <summary>
        /// The preview current preview item.
        /// </summary>
        private PathBuilderObjectNodeModel _previewCurrentItem;

        /// <summary>
        /// The preview window items.
        /// </summary>
        private ObservableCollection<PathBuilderObjectNodeModel> _previewItems;

        /// <summary>
        /// Is the Carbon source returning roots.
        /// </summary>
        private bool _rootsAvailable;

        /// <summary>
        /// The selected object types.
        /// </summary>
        private ObservableCollection<string> _selectedObjectTypes;

        /// <summary>
        /// The <see cref="TypeSelectionMode"/> member.
        /// </summary>
        private SelectionMode _typeSelectionMode;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="PathBuilderViewModel"/> class.
        /// </summary>
         [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed")]
        public PathBuilderViewModel()
        {
            _carbonTreeRootItems = new List<ICarbonObjectRoot>();
            BrowserRoot = new ObservableCollection<PathBuilderObjectNodeModel>();
            ObjectTypes = new ObservableCollection<string>();
            SelectedObjectTypes = new ObservableCollection<string>();
            PreviewItems = new ObservableCollection<PathBuilderObjectNodeModel>();
            // By default several object types can be selected at once.
            TypeSelectionMode = SelectionMode.Multiple;
            InitializeCommands();
            // Handlers are registered under this instance's InstanceId, so only messages for this
            // dialog reach them.
            RegisterForMessages();
        }

        /// <summary>
        /// Gets the object selector mode data source.
        /// </summary>
        public static IEnumerable<EnumMemberViewModel> ObjectSelectorModeDataSource
        {
            get { return EnumDataSource.FromType(typeof(ObjectSelectorMode)); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [absolute path mode].
        /// </summary>
        /// <value><c>true</c> if [absolute path mode]; otherwise, <c>false</c>.</value>
        public bool AbsolutePathMode
        {
            get
            {
                return _absolutePathMode;
            }

            set
            {
                if (_absolutePathMode == value)
                {
                    return;
                }

                _absolutePathMode = value;
                RaisePropertyChanged(AbsolutePathModePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the applies to.
        /// </summary>
        /// <value>
        /// The applies to compatibility group GUID.
        /// </value>
        public Guid AppliesTo
        {
            get { return _appliesTo; }
            set
            {
                if (_appliesTo.Equals(value))
                {
                    return;
                }

                _appliesTo = value;
                RaisePropertyChanged(AppliesToPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the browser current node.
        /// </summary>
        /// <value>
        /// The browser current node.
        /// </value>
        public PathBuilderObjectNodeModel BrowserCurrentNode
        {
            get
            {
                return _browserCurrentNode;
            }

            set
            {
                if (_browserCurrentNode == value)
                {
                    return;
                }

                _browserCurrentNode = value;
                RaisePropertyChanged(BrowserCurrentNodePropertyName);
            }
        }

        /// <summary>
        /// Gets the browser root.
        /// </summary>
        /// <value>
        /// The browser root.
        /// </value>
        public ObservableCollection<PathBuilderObjectNodeModel> BrowserRoot { get; private set; }

        /// <summary>
        /// Gets or sets the command to close the preview window.
        /// </summary>
        public RelayCommand ClosePreviewCommand { get; private set; }

        /// <summary>
        /// Gets or sets the current object selector.
        /// </summary>
        /// <value>
        /// The current object selector.
        /// </value>
        public string CurrentObjectSelector
        {
            get
            {
                return _currentObjectSelector;
            }

            set
            {
                if (_currentObjectSelector == value)
                {
                    return;
                }

                _currentObjectSelector = value;
                RaisePropertyChanged(CurrentObjectSelectorPropertyName);
                UpdateCurrentPathSelector();
            }
        }

        /// <summary>
        /// Gets or sets the object selector mode.
        /// </summary>
        /// <value>
        /// The current object selector mode.
        /// </value>
        public ObjectSelectorMode CurrentObjectSelectorMode
        {
            get
            {
                return _currentObjectSelectorMode;
            }

            set
            {
                if (_currentObjectSelectorMode == value)
                {
                    return;
                }

                _currentObjectSelectorMode = value;
                RaisePropertyChanged(CurrentObjectSelectorModePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the current path selector.
        /// </summary>
        /// <value>
        /// The current path selector.
        /// </value>
        public string CurrentPathSelector
        {
            get
            {
                return _currentPathSelector;
            }

            set
            {
                if (_currentPathSelector == value)
                {
                    return;
                }

                _currentPathSelector = value;
                RaisePropertyChanged(CurrentPathSelectorPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the current property filter.
        /// </summary>
        /// <value>
        /// The current property filter.
        /// </value>
        public string CurrentPropertyFilter
        {
            get
            {
                return _currentPropertyFilter;
            }

            set
            {
                if (_currentPropertyFilter == value)
                {
                    return;
                }

                _currentPropertyFilter = value;
                RaisePropertyChanged(CurrentPropertyFilterPropertyName);
                UpdateCurrentPathSelector();
            }
        }

        /// <summary>
        /// Gets or sets the filter text.
        /// </summary>
        /// <value>
        /// The filter text.
        /// </value>
        public string FilterText
        {
            get
            {
                return _filterText;
            }

            set
            {
                if (_filterText == value)
                {
                    return;
                }

                _filterText = value;
                // The filter predicate is attached once, on first use. After that, changes only
                // refresh the view.
                var view = CollectionViewSource.GetDefaultView(ObjectTypes);
                if (view.Filter == null)
                {
                    view.Filter = new Predicate<object>(Filter);
                }

                view.Refresh();
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is loaded.
        /// </summary>
        /// <value>
        /// Whether this instance is loaded.
        /// </value>
        public bool IsLoaded
        {
            // The instance counts as loaded only when at least one root is present.
            get { return _carbonTreeRootItems != null && _carbonTreeRootItems.Any(); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is path valid.
        /// </summary>
        /// <value>
        /// True if the path is valid; otherwise false.
        /// </value>
        public bool IsPathSelectorValid
        {
            get
            {
                return _isPathSelectorValid;
            }

            set
            {
                if (_isPathSelectorValid == value)
                {
                    return;
                }

                _isPathSelectorValid = value;
                RaisePropertyChanged(IsPathSelectorValidPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this
        /// <see cref="PathBuilderViewModel"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        public bool IsPreviewVisible
        {
            get { return _isPreviewVisible; }
            set
            {
                if (_isPreviewVisible == value)
                {
                    return;
                }

                _isPreviewVisible = value;
                RaisePropertyChanged(IsPreviewVisiblePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the load carbon tree.
        /// </summary>
        /// <value>
        /// The load carbon tree.
        /// </value>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
        public Func<IList<ICarbonObjectRoot>> LoadCarbonTree
        {
            get
            {
                return _loadCarbonTree;
            }

            set
            {
                if (_loadCarbonTree == value)
                {
                    return;
                }

                _loadCarbonTree = value;
                // A new loader only takes effect right away when roots are flagged available.
                // Otherwise loading waits until RootsAvailable turns true.
                if (_rootsAvailable)
                {
                    Load();
                    // This is raised even though the collection instance may be the same, so that
                    // bindings re-read the selection after a reload.
                    RaisePropertyChanged(SelectedObjectTypesPropertyName);
                    DetectAppliesTo();
                }

                RaisePropertyChanged(LoadCarbonTreePropertyName);
            }
        }

        /// <summary>
        /// Gets the object types.
        /// </summary>
        /// <value>
        /// The object types.
        /// </value>
        public ObservableCollection<string> ObjectTypes
        {
            get
            {
                return _objectTypes;
            }

            private set
            {
                // The old collection is cleared before it is replaced, so any view still bound to
                // it shows nothing rather than stale items.
                if (_objectTypes != null)
                {
                    _objectTypes.Clear();
                    _objectTypes = null;
                }

                _objectTypes = value;
                RaisePropertyChanged(ObjectTypesPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the path tree seed.
        /// </summary>
        /// <value>
        /// The path tree seed.
        /// </value>
        public string PathSelector
        {
            get
            {
                return _pathSelector;
            }

            set
            {
                if (_pathSelector == value)
                {
                    return;
                }

                _pathSelector = value;
                RaisePropertyChanged(PathSelectorPropertyName);
                // The path is validated on every change, so IsPathSelectorValid always follows the
                // current text.
                ValidatePathSelector();

                // Any non-empty path set from outside this method stops automatic seeding. Only
                // SeedAbsolutePath and a reset of RootsAvailable turn it back on.
                if (!string.IsNullOrEmpty(_pathSelector))
                {
                    _pathSeedingEnabled = false;
                }
            }
        }

        /// <summary>
        /// Gets or sets the command to preview the results of the selected path.
        /// </summary>
        /// <value>
        /// Command to preview.
        /// </value>
        public RelayCommand PreviewCommand { get; private set; }

        /// <summary>
        /// Gets or sets the preview current item.
        /// </summary>
        /// <value>
        /// The current preview item.
        /// </value>
        public PathBuilderObjectNodeModel PreviewCurrentItem
        {
            get { return _previewCurrentItem; }
            set
            {
                if (_previewCurrentItem == value)
                {
                    return;
                }

                _previewCurrentItem = value;
                RaisePropertyChanged(PreviewCurrentItemPropertyName);
            }
        }

        /// <summary>
        /// Gets the preview items, the collect of objects found using the current path.
        /// </summary>
        public ObservableCollection<PathBuilderObjectNodeModel> PreviewItems
        {
            get { return _previewItems; }
            private set
            {
                if (_previewItems != null)
                {
                    _previewItems.Clear();
                    _previewItems = null;
                }

                _previewItems = value;
                RaisePropertyChanged(PreviewItemsPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [roots available].
        /// </summary>
        /// <value><c>true</c> if [roots available]; otherwise, <c>false</c>.
        /// </value>
        public bool RootsAvailable
        {
            get
            {
                return _rootsAvailable;
            }

            set
            {
                if (_rootsAvailable == value)
                {
                    return;
                }

                _rootsAvailable = value;

                // Turning roots off resets everything that came from the tree and turns seeding
                // back on, so the next load starts as it did at first.
                if (!_rootsAvailable)
                {
                    if (_carbonTreeRootItems != null)
                    {
                        _carbonTreeRootItems.Clear();
                    }

                    BrowserRoot.Clear();
                    AppliesTo = Guid.Empty;
                    BrowserCurrentNode = null;
                    CurrentPathSelector = string.Empty;
                    CurrentPropertyFilter = string.Empty;
                    FilterText = string.Empty;
                    IsPreviewVisible = false;
                    _pathSeedingEnabled = true;
                    // This rebuilds the selector from the cleared state; with no current node it
                    // becomes empty.
                    UpdateCurrentPathSelector();
                }
                else if (_loadCarbonTree != null)
                {
                    Load();
                }

                RaisePropertyChanged(RootsAvailablePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the selected object types.
        /// </summary>
        /// <value>
        /// The selected object types.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Is binding target.")]
        public ObservableCollection<string> SelectedObjectTypes
        {
            get { return _selectedObjectTypes; }
            set
            {
                if (_selectedObjectTypes == value)
                {
                    return;
                }

                _selectedObjectTypes = value;
                RaisePropertyChanged(SelectedObjectTypesPropertyName);
                LoadBrowserRoot();
                if (_absolutePathMode && _pathSeedingEnabled)
                {
                    SeedAbsolutePath();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether one can select multiple types.
        /// </summary>
        /// <value>
        /// The type select mode.
        /// </value>
        public SelectionMode TypeSelectionMode
        {
            get { return _typeSelectionMode; }
            set
            {
                if (_typeSelectionMode == value)
                {
                    return;
                }

                _typeSelectionMode = value;
                RaisePropertyChanged(TypeSelectionModePropertyName);
            }
        }

        /// <summary>
        /// Filters the specified value.
        /// </summary>
        /// <param name="value">
        /// The value.
        /// </param>
        /// <returns>
        /// <c>true</c> if matched; otherwise, <c>false</c>.
        /// </returns>
        public bool Filter(object value)
        {
            // Items that are not strings always pass. A blank filter lets every item through, and
            // matching ignores case and can occur anywhere in the string.
            var asString = value as string;
            if (asString == null)
            {
                return true;
            }

            if (string.IsNullOrWhiteSpace(_filterText))
            {
                return true;
            }

            return asString.IndexOf(_filterText, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        /// <summary>
        /// Raises the <see cref="E:PropertyChanged"/> event.
        /// </summary>
        /// <param name="propertyName">
        /// Name of the property.
        /// </param>
        public override void RaisePropertyChanged(string propertyName)
        {
            base.RaisePropertyChanged(propertyName);
            // A change of browser node clears the property filter and rebuilds the selector. The
            // filter belonged to the node that was selected before, so carrying it over would
            // build a selector for the wrong node.
            if (propertyName == BrowserCurrentNodePropertyName)
            {
                // This setter already rebuilds the selector when the filter changes. The call
                // below covers the case where the filter was already empty, so the setter returned
                // early.
                CurrentPropertyFilter = string.Empty;
                UpdateCurrentPathSelector();
            }
        }

        private void ClosePreview()
        {
            IsPreviewVisible = false;
        }

        /// <summary>
        /// The compatibility group comes from the first root only; an empty or missing tree gives
        /// Guid.Empty.
        /// </summary>
        private void DetectAppliesTo()
        {
            if (_carbonTreeRootItems == null || !_carbonTreeRootItems.Any())
            {
                AppliesTo = Guid.Empty;
                return;
            }

            AppliesTo = CarbonProviderSetManager.GetCompatibilityGroupId(
                                         _carbonTreeRootItems.First().OriginalProviderSetUniqueId);
        }

        /// <summary>
        /// A null list is ignored. Otherwise a new collection is made, which makes the setter run
        /// and reload the browser.
        /// </summary>
        private void HandleSelectedObjectTypesChangedMessage(PathBuilderSelectedObjectTypesChangedMessage message)
        {
            if (message.SelectedObjectTypes == null)
            {
                return;
            }

            SelectedObjectTypes = new ObservableCollection<string>(message.SelectedObjectTypes);
        }

        /// <summary>
        /// This rebuilds the object selector from the current node under the current mode. It does
        /// nothing when no node is selected.
        /// </summary>
        private void HandleUpdateObjectSelectorMessage(PathBuilderUpdateObjectSelectorMessage message)
        {
            if (BrowserCurrentNode == null)
            {
                return;
            }

            CurrentObjectSelector = BrowserCurrentNode.BuildObjectPath(CurrentObjectSelectorMode);
        }

        private void InitializeCommands()
        {
            PreviewCommand = new RelayCommand(Preview);
            ClosePreviewCommand = new RelayCommand(ClosePreview);
        }

        private void Load()
        {
            // The tree is fetched only when nothing is loaded, so a loaded tree is kept until
            // RootsAvailable turns false and clears it.
            if (!IsLoaded)
            {
                LoadCarbonTreeRoot();
            }

            // The loader may return an empty list. The type list is then left as it was.
            if (!IsLoaded)
            {
                return;
            }

            LoadObjectTypes();
        }

        private void LoadBrowserRoot()
        {
            // Nothing is listed until both the tree and its type list exist.
            if (!IsLoaded || !ObjectTypes.Any())
            {
                return;
            }

            var objects = new List<ICarbonObject>();
            Func<ICarbonObject, bool> filter = x => true;

            if (SelectedObjectTypes != null)
            {
                // A null selection keeps the match-all filter, so every descendant is listed. A
                // single type uses a plain comparison; several types use a set lookup.
                if (SelectedObjectTypes.Count == 1)
                {
                    var type = SelectedObjectTypes[0];
                    filter = x => x.ObjectType == type;
                }
                else
                {
                    var selectedObjectTypes = new HashSet<string>(SelectedObjectTypes);
                    filter = x => selectedObjectTypes.Contains(x.ObjectType);
                }
            }

            _carbonTreeRootItems
                .SelectMany(root => root.GetAllDescendents())
                .Where(filter)
                .Each(objects.Add);

            BrowserRoot.Clear();
            objects.Each(x => BrowserRoot.Add(new PathBuilderObjectNodeModel(x)));
            // The first node is selected only when none is selected yet; an earlier choice is
            // kept.
            if (BrowserRoot.Count > 0 && BrowserCurrentNode == null)
            {
                BrowserCurrentNode = BrowserRoot[0];
            }
        }

        private void LoadCarbonTreeRoot()
        {
            if (LoadCarbonTree == null)
            {
                AppliesTo = Guid.Empty;
                return;
            }

            // The result is copied into a new list, so later changes to the returned list don't
            // reach this instance.
            _carbonTreeRootItems = new List<ICarbonObjectRoot>(LoadCarbonTree());
            DetectAppliesTo();
            RaisePropertyChanged(IsLoadedPropertyName);
        }

        private void LoadObjectTypes()
        {
            if (!IsLoaded)
            {
                return;
            }

            var distinctTypes = new HashSet<string>();
            _carbonTreeRootItems.Each(
                rootNode =>
                    rootNode.GetAllDescendents()
                    .Select(desc => desc.ObjectType)
                    .Each(type => distinctTypes.Add(type)));

            // The selection is copied before the view is told to select nothing. Rebuilding
            // ObjectTypes can make the view report an empty selection back through the
            // changed-types message.
            var selectedObjectTypes = new List<string>(SelectedObjectTypes ?? Enumerable.Empty<string>());
            // This clears the selection in the view before the type list is replaced.
            Messenger.Default.Send(
                new PathBuilderSelectTheseObjectTypesMessage(Enumerable.Empty<string>()), InstanceId);

            // Types are listed in sorted order, with each type shown once.
            ObjectTypes.Clear();
            distinctTypes.OrderBy(key => key).Each(ObjectTypes.Add);

            // The browser is cleared so that no node from the previous tree stays selected.
            BrowserRoot.Clear();
            BrowserCurrentNode = null;

            if (!ObjectTypes.Any())
            {
                return;
            }

            if (SelectedObjectTypes == null)
            {
                SelectedObjectTypes = new ObservableCollection<string>();
            }

            // The earlier selection is restored when the rebuild left the selection empty.
            if (!SelectedObjectTypes.Any() && selectedObjectTypes.Any())
            {
                SelectedObjectTypes = new ObservableCollection<string>(selectedObjectTypes);
            }

            // With nothing selected, the type of the first root is the default. Assigning
            // SelectedObjectTypes fills the browser through its setter, so only the other branch
            // calls LoadBrowserRoot directly.
            if (!SelectedObjectTypes.Any())
            {
                var firstNode = _carbonTreeRootItems.FirstOrDefault();
                if (firstNode != null)
                {
                    SelectedObjectTypes = new ObservableCollection<string>(new[] { firstNode.ObjectType });
                }
            }
            else
            {
                LoadBrowserRoot();
            }

            // This pushes the final selection back to the view so both sides agree.
            Messenger.Default.Send(
                new PathBuilderSelectTheseObjectTypesMessage(SelectedObjectTypes), InstanceId);
        }

        private void OnRequestIsPathValidMessageReceived(PathBuilderRequestIsPathValidMessage message)
        {
            if (message == null)
            {
                return;
            }

            if (message.SetPathValid == null)
            {
                return;
            }

            // When a warning is requested for an invalid path, the reply is taken from the warning
            // dialog's result. It stays true if no handler answers. This relies on the message
            // being handled synchronously during Send.
            if (message.ShowWarningOnInvalidPath && !IsPathSelectorValid)
            {
                var warningResult = true;
                Messenger.Default.Send(
                    new PathBuilderShowInvalidPathWarningMessage(result => warningResult = result), InstanceId);

                message.SetPathValid(warningResult);
                return;
            }

            message.SetPathValid(IsPathSelectorValid);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Catch is last chance.")]
        private void Preview()
        {
            // In absolute mode the path is resolved from each tree root. Otherwise it is resolved
            // from each object shown in the browser.
            var carbonObjectRoots = _absolutePathMode
                                        ? _carbonTreeRootItems.OfType<ICarbonObject>().ToList()
                                        : BrowserRoot.Select(
                                            carbonObjectNodeModel =>
                                            carbonObjectNodeModel.CarbonObject).ToList();
            try
            {
                var previewItems =
                    new ObservableCollection<PathBuilderObjectNodeModel>();
                carbonObjectRoots.Each(
                    carbonObjectRoot => ObjectPathResolver.FindObjectsByPath(carbonObjectRoot, PathSelector)
                                            .ToList().Each(item => previewItems.Add(new PathBuilderObjectNodeModel(item))));

                // An empty result raises a non-fatal notice and leaves the earlier preview as it
                // was.
                if (previewItems.Count == 0)
                {
                    Messenger.Default.Send(new NonfatalErrorMessage(
                        Strings.PathBuilderDialog_PathReturnedNoResultsTitle,
                        Strings.PathBuilderDialog_PathReturnedNoResultsMessage,
                        string.Empty),
                    InstanceId);
                }
                else
                {
                    PreviewItems = previewItems;
                    PreviewCurrentItem = PreviewItems.FirstOrDefault();
                    IsPreviewVisible = true;
                }
            }
            catch (Exception ex)
            {
                // The innermost exception is reported, because that is where the resolver's or
                // parser's message is.
                var exceptionString = ex.GetBaseException();
                Messenger.Default.Send(new NonfatalErrorMessage(
                        Strings.PathSelectorError, exceptionString.Message, string.Empty), InstanceId);

                // After a failure the preview is emptied and hidden, so stale results don't stay
                // visible.
                PreviewItems = new ObservableCollection<PathBuilderObjectNodeModel>();
                PreviewCurrentItem = null;
                IsPreviewVisible = false;
            }
        }

        private void RegisterForMessages()
        {
            Messenger.Default.Register<PathBuilderSelectedObjectTypesChangedMessage>(
                this, InstanceId, HandleSelectedObjectTypesChangedMessage);

            Messenger.Default.Register<PathBuilderUpdateObjectSelectorMessage>(
                this, InstanceId, HandleUpdateObjectSelectorMessage);

            // This registration uses the fixed token "PathBuilder" rather than InstanceId, so
            // validity requests reach every instance registered under that token.
            Messenger.Default.Register<PathBuilderRequestIsPathValidMessage>(this, "PathBuilder", OnRequestIsPathValidMessageReceived);
        }

        private void SeedAbsolutePath()
        {
            if (SelectedObjectTypes != null && SelectedObjectTypes.Count > 0)
            {
                var selectorPath = CurrentPathSelector;
                // A lone "." selects the current object and adds no condition, so it is dropped
                // and the seed matches on type only.
                if (string.Equals(selectorPath, ".", StringComparison.Ordinal))
                {
                    selectorPath = null;
                }

                if (SelectedObjectTypes.Count == 1)
                {
                    var type = SelectedObjectTypes[0];
                    // One type gives //[type()=="T"], or //[type()=="T" && (sel)] when a current
                    // selector is present.
                    PathSelector = string.IsNullOrEmpty(selectorPath)
                        ? string.Format(System.Globalization.CultureInfo.InvariantCulture, "//[type()==\"{0}\"]", type)
                        : string.Format(System.Globalization.CultureInfo.InvariantCulture, "//[type()==\"{0}\" && ({1})]", type, selectorPath);
                }
                else
                {
                    // Several types are joined with OR. For A and B this gives (type()=="A") ||
                    // (type()=="B"), and the seed becomes //[(type()=="A") || (type()=="B")], with
                    // " && (sel)" added when there is a selector. Aggregate never sees an empty
                    // sequence because Count is above zero here.
                    var expression = SelectedObjectTypes.Select(x => string.Format(System.Globalization.CultureInfo.InvariantCulture, "(type()==\"{0}\")", x)).Aggregate((x, y) => x + " || " + y);
                    PathSelector = string.IsNullOrEmpty(selectorPath)
                        ? string.Format(System.Globalization.CultureInfo.InvariantCulture, "//[{0}]", expression)
                        : string.Format(System.Globalization.CultureInfo.InvariantCulture, "//[({0}) && ({1})]", expression, selectorPath);
                }

                // Setting PathSelector turns seeding off as soon as it holds text. Seeding is
                // switched back on here, so a path produced by seeding never blocks the next seed.
                _pathSeedingEnabled = true;
            }
        }

        private void UpdateCurrentPathSelector()
        {
            // This setter calls back into this method; the second call does the same work on the
            // same inputs and stops, because the setters return early on unchanged values.
            CurrentObjectSelector = BrowserCurrentNode == null
                                        ? string.Empty
                                        : BrowserCurrentNode.BuildObjectPath(CurrentObjectSelectorMode);
            var sb = new StringBuilder(CurrentObjectSelector);

            if (!string.IsNullOrWhiteSpace(CurrentPropertyFilter))
            {
                switch (CurrentObjectSelectorMode)
                {
                    case ObjectSelectorMode.ObjectName:
                        // For ObjectName mode the filter becomes a new bracketed predicate
                        // appended after the name selector.
                        sb.Append("[" + CurrentPropertyFilter + "]");
                        break;
                    case ObjectSelectorMode.ObjectType:
                        // For ObjectType mode the selector is taken to end in a closing bracket,
                        // so the filter is inserted just before that last character and joins the
                        // type test with " && ". An empty selector is left as it is.
                        if (sb.Length > 0)
                        {
                            sb.Insert(sb.Length - 1, " && " + CurrentPropertyFilter);
                        }

                        break;
                    default:
                        break;
                }
            }

            CurrentPathSelector = sb.ToString();
            if (_absolutePathMode && _pathSeedingEnabled)
            {
                SeedAbsolutePath();
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Library can throw base Exceptions.")]
        private void ValidatePathSelector()
        {
            try
            {
                // The parse result is discarded; only whether the parse throws matters. Any
                // exception, including one on a null path, marks the path invalid.
                PathGrammarParser.Parse(PathSelector);
                IsPathSelectorValid = true;
            }
            catch
            {
                IsPathSelectorValid = false;
            }
        }
    }
}
