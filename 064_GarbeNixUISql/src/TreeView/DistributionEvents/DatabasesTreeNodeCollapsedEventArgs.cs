using System;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree node was collapsed
    /// </summary>
    public class DatabasesTreeNodeCollapsedEventArgs : DatabasesTreeNodeEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeNodeCollapsedEventArgs"/> class.
        /// </summary>
        /// <param name="nodeAffected">The node affected.</param>
        public DatabasesTreeNodeCollapsedEventArgs(DragDropTreeNode nodeAffected)
            : base(nodeAffected)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Collapsing a node is counted as a data modification here even though it only changes
            // how the tree is shown.
            get { return true; }
        }

        /// <summary>
        /// Dispatches the specific event type using an operational processor
        /// </summary>
        /// <param name="processor">The processor.</param>
        public override void Process(IDistributionEventProcessor processor)
        {
            if (processor == null)
            {
                throw new ArgumentNullException("processor");
            }

            // Dispatches to the processor's collapse handler.
            processor.ProcessCollapse(this);
        }
    }
}
