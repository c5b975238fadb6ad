using System;
using System.Windows.Forms;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event arguments for providing a chance to cancel the showing of a 
    /// context menu for a given tree node, and the ability to custom other
    /// than what is already built into the DatabasesTreeView.ContextMenuStrip
    /// </summary>
    public class ContextMenuRequestedEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuRequestedEventArgs"/> class.
        /// </summary>
        /// <param name="node">The node.</param>
        public ContextMenuRequestedEventArgs(System.Windows.Forms.TreeNode node)
        {
            // The node is not checked for null.
            Node = node;
        }

        /// <summary>
        /// Gets or sets a value indicating whether to cancel the opening of the context menu.
        /// </summary>
        /// <value><c>true</c> if cancel; otherwise, <c>false</c>.</value>
        public bool Cancel { get; set; }

        /// <summary>
        /// Gets the node from the treeview that was right-clicked
        /// </summary>
        /// <value>The node.</value>
        public TreeNode Node { get; private set; }

        /// <summary>
        /// Gets or sets the menu strip to use instead of the DatabasesTreeView.ContextMenuStrip
        /// </summary>
        /// <value>The menu strip.</value>
        public ContextMenuStrip MenuStrip { get; set; }
    }
}
