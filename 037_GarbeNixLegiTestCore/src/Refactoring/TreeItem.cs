/*
 * Builds a tree of view-model nodes that mirrors a test suite, its groups, tests, steps and assets
 * for display in a WPF tree view. Each constructor wraps one kind of model object and builds its
 * child nodes recursively. It can add headed sections for steps and assets, then points each
 * direct child's Parent back at itself. Section headings are plain nodes with no wrapped item and
 * an empty icon. Checked, expanded and enabled state raise change notifications, and checking can
 * cascade to descendants.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

#endregion

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Creates tree items for treeview based on type and options.
    /// </summary>
    [ComVisible(false)]
    public class TreeItem : ViewModelBase
    {
        private string _itemText;
        private string _itemSubtext;
        private object _item;
        private System.Windows.Media.Geometry _icon;
        private string _statusText;
        private System.Windows.Media.Geometry _statusIcon;
        /// <summary>
        /// Holds the node's children in display order. AddChildElements appends to this list
        /// through Children, so it must be assigned before any AddChildElements call.
        /// </summary>
        private readonly IList<TreeItem> _children;

        private const string IsCheckedPropertyName = "IsChecked";
        private bool _isChecked;

        private const string IsExpandedPropertyName = "IsExpanded";
        private bool _isExpanded;

        private const string IsEnabledPropertyName = "IsEnabled";
        /// <summary>
        /// Nodes start enabled, while IsChecked and IsExpanded start false.
        /// </summary>
        private bool _isEnabled = true;

        /// <summary>
        /// Group nodes come first, then an assets section when includeAssets is set.
        /// includeElements is only passed down to groups and tests, because a suite shows no steps
        /// of its own.
        /// </summary>
        public TreeItem(ITestSuite testSuite, bool includeElements, bool includeAssets)
        {
            if (testSuite == null) throw new ArgumentNullException("testSuite");
            ItemText = testSuite.Name;
            Item = testSuite;
            // Assigned here, before AddChildElements runs, because that method adds to this list.
            _children =
                testSuite.TestGroups.Select(x => new TreeItem(x, includeElements, includeAssets)).ToList();
            if (includeAssets)
            {
                AddChildElements(testSuite.Assets, Strings.TreeItem_TreeItem_Assets);
            }
            // Runs after all children are added so the assets heading also gets its Parent. The
            // nodes inside a heading are already parented by the heading's own constructor.
            _children.Each(x => x.Parent = this);
            Icon = System.Windows.Media.Geometry.Parse(testSuite.IconGeometry);

            IsSelectable = true;
        }

        /// <summary>
        /// Children come in run order: group setup, per-test setup, the tests, per-test teardown,
        /// group teardown, then assets. Each heading appears only when its list is non-empty.
        /// </summary>
        public TreeItem(ITestGroup testGroup, bool includeElements, bool includeAssets)
        {
            if (testGroup == null) throw new ArgumentNullException("testGroup");
            ItemText = testGroup.Name;
            Item = testGroup;
            // This is lazy, so the test nodes are created only when enumerated below, after the
            // setup headings, which puts them between the setup and teardown sections.
            var tests = testGroup.Tests.Select(x => new TreeItem(x, includeElements, includeAssets));
            _children = new List<TreeItem>();
            if (includeElements)
            {
                AddChildElements(testGroup.GroupInitializationSteps, Strings.TreeItem_TreeItem_Group_setup);
                AddChildElements(testGroup.TestInitializationSteps, Strings.TreeItem_TreeItem_Group_level_test_setup);
            }
            tests.Each(_children.Add);
            if (includeElements)
            {
                AddChildElements(testGroup.TestTeardownSteps, Strings.TreeItem_TreeItem_Group_level_test_teardown);
                AddChildElements(testGroup.GroupTeardownSteps, Strings.TreeItem_TreeItem_Group_teardown);
            }
            if (includeAssets)
            {
                AddChildElements(testGroup.Assets, Strings.TreeItem_TreeItem_Assets);
            }
            _children.Each(x => x.Parent = this);
            Icon = System.Windows.Media.Geometry.Parse(testGroup.IconGeometry);
            
            IsSelectable = true;
        }

        public TreeItem(ITest test, bool includeElements, bool includeAssets)
        {
            if (test == null) throw new ArgumentNullException("test");
            ItemText = test.Name;
            Item = test;
            _children = new List<TreeItem>();
            if (includeElements)
            {
                AddChildElements(test.InitializationSteps, Strings.TreeItem_TreeItem_Setup);
                // The Execution section is skipped when no track has steps. Example: two tracks
                // with 3 and 0 steps give one Execution heading holding a single track node with 3
                // step nodes. A single track with 3 steps puts those 3 step nodes straight under
                // the heading instead.
                if (test.ExecutionTracks.SelectMany(x => x.Steps).Any())
                {
                    if (test.ExecutionTracks.Count == 1)
                    {
                        AddChildElements(test.ExecutionTracks[0].Steps, Strings.TreeItem_TreeItem_Execution);
                    }
                    else
                    {
                        Children.Add(new TreeItem(Strings.TreeItem_TreeItem_Execution, null,
                                                  test.ExecutionTracks
                                                      .Where(x => x.Steps.Any())
                                                      .Select(x => new TreeItem(x)),
                                                  System.Windows.Media.Geometry.Empty));
                    }
                }
                AddChildElements(test.Assertions, Strings.TreeItem_TreeItem_Assertions);
                AddChildElements(test.TeardownSteps, Strings.TreeItem_TreeItem_Teardown);
            }
            if (includeAssets)
            {
                AddChildElements(test.Assets, Strings.TreeItem_TreeItem_Assets);
            }
            _children.Each(x => x.Parent = this);
            Icon = System.Windows.Media.Geometry.Parse(test.IconGeometry);

            IsSelectable = true;
        }

        /// <summary>
        /// Leaf node for a step, assertion or asset. It is built with no children.
        /// </summary>
        public TreeItem(ITestObject testObject)
        {
            if (testObject == null) throw new ArgumentNullException("testObject");
            ItemText = testObject.Name;
            Item = testObject;
            _children = new List<TreeItem>();
            Icon = System.Windows.Media.Geometry.Parse(testObject.IconGeometry);

            IsSelectable = true;
        }

        public TreeItem(ITestExecutionTrack executionTrack)
        {
            if (executionTrack == null) throw new ArgumentNullException("executionTrack");
            ItemText = executionTrack.Name;
            Item = executionTrack;
            // Parent is set inline here because this constructor has no separate parenting pass.
            _children = executionTrack.Steps.Select(x => new TreeItem(x) { Parent = this }).ToList();
            Icon = System.Windows.Media.Geometry.Parse(executionTrack.IconGeometry);

            IsSelectable = true;
        }

        /// <summary>
        /// Builds a section heading or any custom node. A null children sequence yields an empty
        /// list, and each given child is reparented to this node.
        /// </summary>
        public TreeItem(string itemText, object item, IEnumerable<TreeItem> children, System.Windows.Media.Geometry icon)
        {
            ItemText = itemText;
            Item = item;
            Icon = icon;
            _children = (children != null ? children.ToList() : new List<TreeItem>());
            _children.Each(x => x.Parent = this);

            IsSelectable = true;
        }

        /// <summary>
        /// Adds one heading node titled elementTitle, with a child node wrapping each element. An
        /// empty collection adds nothing, so empty sections never appear.
        /// </summary>
        private void AddChildElements<T>(ICollection<T> steps, string elementTitle) where T : ITestObject
        {
            if (steps.Any())
            {
                Children.Add(new TreeItem(elementTitle, null, steps.Select(x => new TreeItem(x)), System.Windows.Media.Geometry.Empty));
            }

            IsSelectable = true;
        }

        public string ItemText
        {
            get { return _itemText; }
            private set { _itemText = value; }
        }

        public string ItemSubtext
        {
            get { return _itemSubtext; }
            set { _itemSubtext = value; }
        }

        public object Item
        {
            get { return _item; }
            private set { _item = value; }
        }

        public System.Windows.Media.Geometry Icon
        {
            get { return _icon; }
            private set { _icon = value; }
        }

        public string StatusText
        {
            get { return _statusText; }
            set { _statusText = value; }
        }

        public System.Windows.Media.Geometry StatusIcon
        {
            get { return _statusIcon; }
            set { _statusIcon = value; }
        }

        /// <summary>
        /// Set by the parent node's constructor; it stays null for a root node.
        /// </summary>
        public TreeItem Parent { get; set; }

        public IList<TreeItem> Children
        {
            get { return _children; }
        }

        /// <summary>
        /// Should this item be selectable?
        /// </summary>
        public bool IsSelectable { get; set; }
        /// <summary>
        /// When true, a change to IsChecked is copied onto descendants.
        /// </summary>
        public bool PropagateSelectionToChildren { get; set; }

        public bool IsChecked
        {
            get { return _isChecked; }
            set
            {
                // Returning early on an unchanged value prevents repeated notifications and
                // repeated cascades.
                if (_isChecked == value) return;
                _isChecked = value;
                if (PropagateSelectionToChildren)
                {
                    // Sets IsChecked on each node that Flatten yields for each child. Each of
                    // those setters may cascade further if that node's own
                    // PropagateSelectionToChildren is set.
                    Children.SelectMany(c => c.Flatten(x => x.Children)).Each(obj => obj.IsChecked = value);
                }
                RaisePropertyChanged(IsCheckedPropertyName);
            }
        }

        public bool IsExpanded
        {
            get { return _isExpanded; }
            set
            {
                if (_isExpanded == value) return;
                _isExpanded = value;
                RaisePropertyChanged(IsExpandedPropertyName);
            }
        }

        /// <summary>
        /// Defaults to true. Like IsExpanded, it raises a notification only when the value actually
        /// changes.
        /// </summary>
        public bool IsEnabled
        {
            get { return _isEnabled; }
            set
            {
                if (value == _isEnabled) return;
                _isEnabled = value;
                RaisePropertyChanged(IsEnabledPropertyName);
            }
        }
    }
}
