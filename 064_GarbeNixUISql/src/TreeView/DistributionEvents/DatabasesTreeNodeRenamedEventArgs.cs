using System;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree rename event occurred on a node
    /// </summary>
    public class DatabasesTreeNodeRenamedEventArgs : DatabasesTreeNodeEventArgs
    {
        private readonly string _newLabel;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeNodeRenamedEventArgs"/> class.
        /// </summary>
        /// <param name="nodeAffected">The node affected.</param>
        /// <param name="newLabel">The new label.</param>
        public DatabasesTreeNodeRenamedEventArgs(DragDropTreeNode nodeAffected, string newLabel)
            : base(nodeAffected)
        {
            // Only the new label is carried. The old label is whatever the affected node holds
            // when the event is processed.
            _newLabel = newLabel;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Renaming a node counts as a data modification.
            get { return true; }
        }

        /// <summary>
        /// Gets the new label.
        /// </summary>
        /// <value>The new label.</value>
        public string NewLabel
        {
            get
            {
                return _newLabel;
            }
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

            // Dispatches to the processor's rename handler.
            processor.ProcessRename(this);
        }
    }
}
