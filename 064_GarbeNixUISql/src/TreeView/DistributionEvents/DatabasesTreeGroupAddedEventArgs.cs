using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree Group was added
    /// </summary>
    public class DatabasesTreeGroupAddedEventArgs : DatabasesTreeGroupEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeGroupAddedEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        public DatabasesTreeGroupAddedEventArgs(GroupEntry group)
            : base(group)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Adding a group changes the tree structure, so this counts as a data modification.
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

            // Dispatches to the processor's group-added handler.
            processor.ProcessGroupAdded(this);
        }
    }
}
