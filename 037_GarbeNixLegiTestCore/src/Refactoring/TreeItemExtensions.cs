/*
 * Recursive helpers over TreeItem hierarchies: checking nodes that match a predicate, expanding a
 * node's ancestor chain, setting enabled state on a whole subtree, and removing children that
 * match a predicate.
 */
using System;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    public static class TreeItemExtensions
    {
        public static void CheckItems(this TreeItem treeItem, Func<TreeItem, bool> predicate)
        {
            if (treeItem == null)
            {
                throw new ArgumentNullException("treeItem");
            }

            if (predicate == null)
            {
                throw new ArgumentNullException("predicate");
            }

            // Children are handled first, so the whole subtree is visited even when this node does
            // not match. Matching nodes are only ever set to checked, never unchecked.
            treeItem.Children.Each(x => x.CheckItems(predicate));

            if (!predicate(treeItem))
            {
                return;
            }

            treeItem.IsChecked = true;
        }

        public static void ExpandItem(this TreeItem treeItem)
        {
            if (treeItem == null)
            {
                throw new ArgumentNullException("treeItem");
            }

            // Includes the item itself and walks Parent up to the root, so the item ends up
            // visible in the tree.
            for (var current = treeItem; current != null; current = current.Parent)
            {
                current.IsExpanded = true;
            }
        }

        public static void SetIsEnabled(this TreeItem treeItem, bool isEnabled)
        {
            if (treeItem == null)
            {
                throw new ArgumentNullException("treeItem");
            }

            treeItem.IsEnabled = isEnabled;
            // Unlike a walk that stops at checked nodes, this reaches every descendant.
            treeItem.Children.Each(x => x.SetIsEnabled(isEnabled));
        }

        public static void Prune(this TreeItem treeItem, Func<TreeItem, bool> canRemove)
        {
            if (treeItem == null)
            {
                throw new ArgumentNullException("treeItem");
            }

            if (canRemove == null)
            {
                throw new ArgumentNullException("canRemove");
            }

            // The node passed in is never removed itself, only its descendants.
            for (var i = 0; i < treeItem.Children.Count; i++)
            {
                // Pruning the child's subtree first means canRemove sees the child with its
                // children already pruned.
                Prune(treeItem.Children[i], canRemove);

                if (canRemove(treeItem.Children[i]))
                {
                    treeItem.Children.RemoveAt(i);
                    // Steps back so the next child, now shifted into slot i, is not skipped.
                    // Example: with children [A, B, C], removing A at i=0 sets i to -1, and the
                    // loop then checks B at 0.
                    i--;
                }
            }
        }
    }
}
