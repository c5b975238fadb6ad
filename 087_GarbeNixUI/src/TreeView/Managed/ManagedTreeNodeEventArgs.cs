namespace GarbeNix.UI.TreeView.Managed
{
    using System;

    /// <summary>
    ///   The managed tree node event args.
    /// </summary>
    public class ManagedTreeNodeEventArgs : EventArgs
    {
        /// <summary>
        ///   Initializes a new instance of the <see cref="ManagedTreeNodeEventArgs" /> class.
        /// </summary>
        /// <param name="node">
        ///   The node.
        /// </param>
        public ManagedTreeNodeEventArgs(ManagedTreeNode node)
        {
            // Node is stored as given and may be null.
            Node = node;
        }

        /// <summary>
        ///   Gets Node.
        /// </summary>
        public ManagedTreeNode Node { get; private set; }
    }
}
