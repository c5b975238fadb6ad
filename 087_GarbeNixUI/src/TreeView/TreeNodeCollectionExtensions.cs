/*
 * Collapses single-child levels of a tree: when a node's child collection holds exactly one node
 * that has children of its own, that lone node is removed and its children take its place. For
 * example, A → [B → [C, D]] becomes A → [C, D].
 */
using System.Windows.Forms;

namespace GarbeNix.UI.TreeView
{
    public static class TreeNodeCollectionExtensions
    {
        public static void Flatten(this TreeNodeCollection nodeCollection)
        {
            if (nodeCollection == null)
            {
                return;
            }

            foreach (TreeNode node in nodeCollection)
            {
                // Children are flattened first, so deeper levels collapse before this level is
                // checked.
                Flatten(node.Nodes);
            }

            if ((nodeCollection.Count == 1) && (nodeCollection[0].Nodes.Count > 0))
            {
                var flattenNode = nodeCollection[0];
                var parentCollection = flattenNode.Parent;
                if (parentCollection != null)
                {
                    // Inserting at index 0 while walking backwards keeps the children's order; a
                    // top-level lone node has no Parent and stays.
                    for (var index = flattenNode.Nodes.Count - 1; index >= 0; index--)
                    {
                        TreeNode ndToMove = flattenNode.Nodes[index];
                        flattenNode.Nodes.RemoveAt(index);
                        parentCollection.Nodes.Insert(0, ndToMove);
                    }

                    parentCollection.Nodes.Remove(flattenNode);
                }
            }
        }
    }
}
