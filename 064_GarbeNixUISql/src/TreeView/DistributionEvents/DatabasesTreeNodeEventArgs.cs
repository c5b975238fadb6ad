using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// Base class for packaged DatabasesTree events that are node related but not always
    /// data modifying events
    /// </summary>
    public abstract class DatabasesTreeNodeEventArgs : DatabasesTreeEventArgs
    {
        private readonly DragDropTreeNode _node;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeNodeEventArgs"/> class.
        /// </summary>
        /// <param name="nodeAffected">The node affected.</param>
        protected DatabasesTreeNodeEventArgs(DragDropTreeNode nodeAffected)
        {
            // The node is stored as given. It can be null, and it is not copied.
            _node = nodeAffected;
        }

        /// <summary>
        /// Gets the node affected.
        /// </summary>
        /// <value>The node affected.</value>
        public DragDropTreeNode NodeAffected
        {
            get
            {
                return _node;
            }
        }
    }
}
