using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GarbeNix.UI.TreeView
{
    /// <summary>
    /// Efficiently captures the state of a tree view control as defined by the set of expanded and selected nodes within the tree.
    /// </summary>
    public class TreeViewStateSnapshot
    {
        /// <summary>
        /// Nodes are matched by FullPath, not by identity, so state survives a rebuild. Nodes that
        /// share a path all expand, and the last one visited with the selected path becomes
        /// selected.
        /// </summary>
        private string _selectedNode;
        private readonly List<string> _expandedNodes = new List<string>();

        /// <summary>
        /// Captures the state of the provided treeview and stores it for later application.
        /// </summary>
        /// <param name="treeView">The target treeview.</param>
        /// <returns>Snapshot of the current state of the tree.</returns>
        public static TreeViewStateSnapshot Create(System.Windows.Forms.TreeView treeView)
        {
            if (treeView == null)
            {
                throw new ArgumentNullException("treeView");
            }

            var snapshot = new TreeViewStateSnapshot();

            if (treeView.SelectedNode != null)
            {
                try
                {
                    // If this throws, _selectedNode stays null and Apply selects nothing.
                    snapshot._selectedNode = treeView.SelectedNode.FullPath;
                }
                catch (InvalidOperationException)
                {
                    // apparently, on some combination of OS and framework, 
                    // something weird happens in the TreeView.SelectedNode.FullPath getter
                    // but we don't need to break for this
                }
            }

            // Every node is visited, including children of collapsed nodes, so their expanded
            // state is kept too.
            HandleNodeSnapshot(treeView.Nodes, snapshot);

            return snapshot;
        }

        /// <summary>
        /// Searches for and applies previous expanded and selected state defined in the snapshot to the tree.
        /// </summary>
        /// <param name="treeView">The target treeview.</param>
        public void Apply(System.Windows.Forms.TreeView treeView)
        {
            if (treeView == null)
            {
                throw new ArgumentNullException("treeView");
            }

            var expandedPaths = new Dictionary<string, object>();

            // The check runs lazily while entries are added, so duplicate paths are skipped
            // instead of making Add throw.
            foreach (var s in _expandedNodes.Where(s => !expandedPaths.ContainsKey(s)))
            {
                // use nulls because we don't actually need the value stored internally
                expandedPaths.Add(s, null);
            }

            HandleNodeApply(treeView, treeView.Nodes, expandedPaths);
        }

        private static void HandleNodeSnapshot(
            System.Collections.IEnumerable treeNodeCollection,
            TreeViewStateSnapshot treeViewStateSnapshot)
        {
            foreach (TreeNode childNode in treeNodeCollection)
            {
                try
                {
                    if (childNode.IsExpanded)
                    {
                        treeViewStateSnapshot._expandedNodes.Add(childNode.FullPath);
                    }
                }
                catch (InvalidOperationException)
                {
                    // apparently, on some combination of OS and framework, 
                    // something weird happens in the TreeNode.FullPath getter
                    // but we don't need to break for this
                }

                HandleNodeSnapshot(childNode.Nodes, treeViewStateSnapshot);
            }
        }

        private void HandleNodeApply(
            System.Windows.Forms.TreeView treeView,
            System.Collections.IEnumerable treeNodeCollection,
            IDictionary<string, object> expandedPaths)
        {
            foreach (TreeNode childNode in treeNodeCollection)
            {
                try
                {
                    // A failure reading FullPath skips both selection and expansion for this node,
                    // but its children are still visited.
                    if (childNode.FullPath == _selectedNode)
                    {
                        treeView.SelectedNode = childNode;
                    }

                    if (expandedPaths.ContainsKey(childNode.FullPath))
                    {
                        childNode.Expand();
                    }
                }
                catch (InvalidOperationException)
                {
                    // apparently, on some combination of OS and framework, 
                    // something weird happens in the TreeNode.FullPath getter
                    // but we don't need to break for this
                }

                HandleNodeApply(treeView, childNode.Nodes, expandedPaths);
            }
        }
    }
}
