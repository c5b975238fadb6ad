using System.Collections.Generic;

namespace GarbeNix.UI.TreeView.Managed
{
    /// <summary>
    /// Shared container interface for managed tree nodes.
    /// </summary>
    public interface IManagedTreeNodeContainer : IEnumerable<ManagedTreeNode>
    {
        /// <summary>
        /// Adds a managed tree node to the container.
        /// </summary>
        /// <param name="node">The node to add.</param>
        /// <returns>The added node.</returns>
        ManagedTreeNode Add(ManagedTreeNode node);
        /// <summary>
        /// Adds a range of managed tree nodes to the container.
        /// </summary>
        /// <param name="addableNodes">The collections of nodes to add.</param>
        void AddRange(IEnumerable<ManagedTreeNode> addableNodes);
        /// <summary>
        /// Clear the container of all managed tree nodes.
        /// </summary>
        void Clear();
        /// <summary>
        /// Inserts a node at the specified index location.
        /// </summary>
        /// <param name="index">The index at which to insert the node.</param>
        /// <param name="node">The node to insert.</param>
        /// <returns>The inserted node.</returns>
        ManagedTreeNode Insert(int index, ManagedTreeNode node);
    }
}
