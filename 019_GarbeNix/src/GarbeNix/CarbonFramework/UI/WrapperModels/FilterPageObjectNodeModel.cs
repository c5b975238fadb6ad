/*
 * Tree-node view model for a filter page. Each node wraps a carbon object, a browse object or a
 * dynamic object node, and carries one of the filter states None, Excluded, ExcludedByParent or
 * Included. The constructor used sets the node's starting state and picks the loader delegate that
 * LoadChildren later calls, so children are created on demand and receive this node as Parent.
 * Every node passes the same filter-set dictionary to its children, and looking a node up in it
 * marks the matching entry as visited. Changing a node's state pushes a derived state down to its
 * loaded children, while explicit Excluded or Included choices below are kept.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Properties;

using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework.UI.WrapperModels
{
    public class FilterPageObjectNodeModel : ViewModelBase
    {
        /// <summary>
        /// Set only by the dynamic-node constructors. It is passed to the node loader and to every
        /// child, so the whole subtree uses the same exclusions.
        /// </summary>
        private readonly ISet<string> _excludedTypeNames;
        private readonly IDictionary<PathFilterEntry, VisitablePathFilterEntry> _filterSet;
        /// <summary>
        /// Chosen by the constructor to match the wrapped source; the public LoadChildren just
        /// forwards to it.
        /// </summary>
        private readonly Action<Action<bool>, Action<string>> _loadChildrenFunction;
        /// <summary>
        /// Exactly one of _node and _object is set, depending on the constructor; CarbonObject,
        /// Path and Text read whichever is present.
        /// </summary>
        private readonly DynamicCarbonObjectNode _node;
        private readonly ICarbonObjectNameTree _object;
        private FilterState _filterState;
        private ObservableCollection<FilterPageObjectNodeModel> _children;

        // must be ICarbonObject
        public FilterPageObjectNodeModel(ICarbonObject @object, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet)
            : this(@object, filterSet, null)
        {}

        // must be ICarbonObject
        public FilterPageObjectNodeModel(ICarbonObject @object, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet, FilterPageObjectNodeModel parent)
            : this(filterSet, parent)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            _object = @object;
            // Runs after the chained constructor has set Parent, which GetFilterState reads to
            // inherit an excluded state from the parent.
            _filterState = GetFilterState(filterSet, @object);
            _loadChildrenFunction = LoadChildrenFromCarbonObject;
            // HasChildren is taken once here from the source and is not refreshed by a later load.
            HasChildren = @object.Any();
        }

        // must be CarbonBrowseobject
        public FilterPageObjectNodeModel(CarbonBrowseObject browseObject, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet)
            : this(browseObject, filterSet, null)
        {}

        // must be CarbonBrowseobject
        public FilterPageObjectNodeModel(CarbonBrowseObject browseObject, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet, FilterPageObjectNodeModel parent)
            : this(filterSet, parent)
        {
            if (browseObject == null)
            {
                throw new ArgumentNullException("browseObject");
            }

            _object = browseObject;
            // Browse objects skip the filter-set lookup and always start as Included, so no filter
            // entry is marked as visited for them.
            _filterState = FilterState.Included;
            _loadChildrenFunction = LoadChildrenFromBrowseObject;
            HasChildren = browseObject.Any();
        }

        // must be DynamicCarbonObjectNode
        public FilterPageObjectNodeModel(DynamicCarbonObjectNode node, ISet<string> excludedTypeNames, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet)
            : this(node, excludedTypeNames, filterSet, null)
        {}

        // must be DynamicCarbonObjectNode
        public FilterPageObjectNodeModel(DynamicCarbonObjectNode node, ISet<string> excludedTypeNames, IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet, FilterPageObjectNodeModel parent)
            : this(filterSet, parent)
        {
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            if (excludedTypeNames == null)
            {
                throw new ArgumentNullException("excludedTypeNames");
            }

            _node = node;
            _excludedTypeNames = excludedTypeNames;
            _filterState = GetFilterState(filterSet, node);
            _loadChildrenFunction = LoadChildrenFromDynamicCarbonObjectNode;
            HasChildren = node.HasChildren;
        }

        /// <summary>
        /// Setup shared by every public constructor: it rejects a null filter set, records the
        /// parent, and creates the empty Children collection and the toggle command.
        /// </summary>
        private FilterPageObjectNodeModel(IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet, FilterPageObjectNodeModel parent)
        {
            if (filterSet == null)
            {
                throw new ArgumentNullException("filterSet");
            }

            _filterSet = filterSet;
            Parent = parent;
            Children = new ObservableCollection<FilterPageObjectNodeModel>();
            ChangeFilterStateCommand = new RelayCommand(ChangeFilterState);
        }

        public ICarbonObjectNameTree CarbonObject
        {
            get
            {
                // Prefers the carbon or browse object and falls back to the dynamic node, which is
                // the only source when a node-based constructor was used.
                return _object ?? _node;
            }
        }

        public RelayCommand ChangeFilterStateCommand { get; private set; }

        public ObservableCollection<FilterPageObjectNodeModel> Children
        {
            get
            {
                return _children;
            }

            private set
            {
                _children = value;
            }
        }

        public FilterState FilterState
        {
            get
            {
                return _filterState;
            }

            set
            {
                // Returning early on an equal value stops both propagation and the change
                // notification when nothing changes.
                if (_filterState == value)
                {
                    return;
                }

                _filterState = value;
                // Children are updated before the notification is raised. Each child's own setter
                // repeats this for its children, so a change ripples through the whole loaded
                // subtree.
                Children.Each(x => x.ApplyParentFilterState(value));

                RaisePropertyChanged("FilterState");
            }
        }

        public bool HasChildren { get; private set; }
        
        public FilterPageObjectNodeModel Parent { get; private set; }

        public string Path
        {
            get
            {
                // Dynamic-node wrappers have no _object, so they always report an empty path.
                return _object == null ? string.Empty : ObjectPathResolver.GetObjectPath(_object);
            }
        }

        public string Text
        {
            get
            {
                return _object == null ? _node.ObjectName : _object.ObjectName;
            }
        }

        public override void Cleanup()
        {
            // Children are cleaned up depth-first before the list is cleared, and the base cleanup
            // runs last.
            Children.Each(x => x.Cleanup());
            Children.Clear();
            base.Cleanup();
        }

        /// <summary>
        /// Resets every loaded descendant to the state this node implies, wiping explicit Excluded
        /// or Included choices below it. For example, an Excluded node sets each child to
        /// ExcludedByParent, while a None or Included node sets each child to None. Each child then
        /// repeats this from its new state, so the whole loaded subtree follows.
        /// </summary>
        public void ClearChildSettings()
        {
            FilterState effectiveValue;

            switch (FilterState)
            {
                case FilterState.Excluded:
                case FilterState.ExcludedByParent:
                    effectiveValue = FilterState.ExcludedByParent;
                    break;

                default:
                    effectiveValue = FilterState.None;
                    break;
            }

            Children.Each(
                x =>
                {
                    // Assigning the child's state still propagates through its setter, but the
                    // recursive call then overwrites any grandchildren that kept an explicit
                    // state.
                    x.FilterState = effectiveValue;
                    x.ClearChildSettings();
                });
        }

        public void LoadChildren(Action<bool> onComplete, Action<string> onErrorMessage)
        {
            _loadChildrenFunction(onComplete, onErrorMessage);
        }

        /// <summary>
        /// Derives a child's state from its parent's new value. A child explicitly set to Excluded
        /// or Included keeps that state. Any other child becomes ExcludedByParent under an excluded
        /// parent and None otherwise, and a value outside the four listed cases changes nothing.
        /// </summary>
        private void ApplyParentFilterState(FilterState value)
        {
            switch (value)
            {
                case FilterState.Excluded:
                case FilterState.ExcludedByParent:
                    if (FilterState != FilterState.Excluded && FilterState != FilterState.Included)
                    {
                        FilterState = FilterState.ExcludedByParent;
                    }
                    break;

                case FilterState.None:
                case FilterState.Included:
                    if (FilterState != FilterState.Excluded && FilterState != FilterState.Included)
                    {
                        FilterState = FilterState.None;
                    }
                    break;
            }
        }

        /// <summary>
        /// Toggle-command handler that cycles the state: None goes to Excluded, ExcludedByParent
        /// goes to Included, and Excluded or Included fall back to the state inherited from the
        /// parent, or None at the root. For example, under an Excluded parent a node cycles
        /// ExcludedByParent, Included, ExcludedByParent. Under a None parent it cycles None,
        /// Excluded, None.
        /// </summary>
        private void ChangeFilterState()
        {
            switch (FilterState)
            {
                // if we don't know anything about the filter state, choose to ignore the item
                case FilterState.None:
                    FilterState = FilterState.Excluded;
                    break;

                case FilterState.Excluded:
                    if (Parent != null)
                    {
                        if (Parent.FilterState == FilterState.Excluded || Parent.FilterState == FilterState.ExcludedByParent)
                        {
                            FilterState = FilterState.ExcludedByParent;
                        }
                        else
                        {
                            FilterState = FilterState.None;
                        }
                    }
                    else
                    {
                        FilterState = FilterState.None;
                    }
                    break;

                case FilterState.ExcludedByParent:
                    FilterState = FilterState.Included;
                    break;

                case FilterState.Included:
                    if (Parent != null)
                    {
                        if (Parent.FilterState == FilterState.Included || Parent.FilterState == FilterState.None)
                        {
                            FilterState = FilterState.None;
                        }
                        else
                        {
                            FilterState = FilterState.ExcludedByParent;
                        }
                    }
                    else
                    {
                        FilterState = FilterState.None;
                    }
                    break;
            }
        }

        /// <summary>
        /// Computes a node's starting state from the shared filter set, falling back to the
        /// parent's state. An Excluded entry becomes ExcludedByParent when the parent is already
        /// excluded, and Excluded otherwise; an Included entry becomes Included. With no entry, or
        /// an entry in any other exclusion state, a root gets None and a child gets
        /// ExcludedByParent under an excluded parent or None otherwise.
        /// </summary>
        private FilterState GetFilterState(IDictionary<PathFilterEntry, VisitablePathFilterEntry> filterSet, ICarbonObjectNameTree carbonObject)
        {
            var itemPath = new PathFilterEntry(carbonObject);
            VisitablePathFilterEntry excludedPath;

            if (filterSet.TryGetValue(itemPath, out excludedPath))
            {
                // Marks the entry as matched by a node in the tree, even when its exclusion state
                // then falls through to the parent-based result.
                excludedPath.HasBeenVisited = true;

                switch (excludedPath.ExclusionState)
                {
                    case ExclusionState.Excluded:
                    {
                        if (Parent != null)
                        {
                            if (Parent.FilterState == FilterState.ExcludedByParent || Parent.FilterState == FilterState.Excluded)
                            {
                                return FilterState.ExcludedByParent;
                            }
                        }

                        return FilterState.Excluded;
                    }

                    case ExclusionState.Included:
                        return FilterState.Included;
                }
            }

            if (Parent == null)
            {
                return FilterState.None;
            }

            switch (Parent.FilterState)
            {
                case FilterState.Excluded:
                case FilterState.ExcludedByParent:
                    return FilterState.ExcludedByParent;

                default:
                    return FilterState.None;
            }
        }

        // must be DynamicCarbonObjectNode
        private List<FilterPageObjectNodeModel> LoadChildren()
        {
            // Runs on a worker thread and only builds the list: each child shares this node's
            // exclusions and filter set, and the list is sorted by display text. It is not added
            // to Children here.
            return _node.LoadChildren(_excludedTypeNames)
                        .Select(x => new FilterPageObjectNodeModel(x, _excludedTypeNames, _filterSet, this))
                        .OrderBy(x => x.Text)
                        .ToList();
        }

        // must be CarbonBrowseObject
        private void LoadChildrenFromBrowseObject(Action<bool> onComplete, Action<string> onErrorMessage)
        {
            var carbonObject = _object as CarbonBrowseObject;
            if (carbonObject == null)
            {
                onComplete(false);
                return;
            }

            // Children are created synchronously, sorted by Text, and appended to the existing
            // collection without clearing it first. The completion flag then tells whether any
            // child exists afterwards.
            carbonObject.Select(x => new FilterPageObjectNodeModel(x, _filterSet, this))
                        .OrderBy(x => x.Text)
                        .Each(Children.Add);
            onComplete(Children.Any());
        }

        // must be ICarbonObject
        private void LoadChildrenFromCarbonObject(Action<bool> onComplete, Action<string> onErrorMessage)
        {
            var carbonObject = _object as ICarbonObject;
            if (carbonObject == null)
            {
                onComplete(false);
                return;
            }

            carbonObject.Select(x => new FilterPageObjectNodeModel(x, _filterSet, this))
                        .OrderBy(x => x.Text)
                        .Each(Children.Add);
            onComplete(Children.Any());
        }

        // must be DynamicCarbonObjectNode
        private void LoadChildrenFromDynamicCarbonObjectNode(Action<bool> onComplete, Action<string> onErrorMessage)
        {
            // Loads on a thread-pool task and adds the results in a continuation scheduled on the
            // caller's synchronization context, so Children only changes on that context. This
            // method must therefore be called from a thread that has one, such as the UI thread.
            System.Threading.Tasks.Task.Factory.StartNew(() => LoadChildren())
                                               .ContinueWith(task =>
                                               {
                                                   try
                                                   {
                                                       // Reading Result of a faulted task throws
                                                       // AggregateException, which routes loader failures
                                                       // to the catch block.
                                                       task.Result.Each(Children.Add);
                                                       onComplete(Children.Any());
                                                   }
                                                   catch (AggregateException ex)
                                                   {
                                                       // Joins all inner exception messages with line
                                                       // breaks into one text. That text goes into the
                                                       // localized error message, which is sent after
                                                       // onComplete(false) reports the failure.
                                                       var message = ex.InnerExceptions.Select(x => x.Message)
                                                                       .Aggregate((x, y) => x + Environment.NewLine + y);

                                                       onComplete(false);
                                                       onErrorMessage(string.Format(CultureInfo.CurrentCulture, Strings.FilterPageObjectNodeModel_ChildLoadError, message));
                                                   }
                                               }, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());
        }
    }
}
