using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree known server record was removed
    /// </summary>
    public class DatabasesTreeKnownServerRemovedEventArgs : DatabasesTreeKnownServerEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerRemovedEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        public DatabasesTreeKnownServerRemovedEventArgs(KnownServerRecord knownServer)
            : base(knownServer)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Removing a known server counts as a data modification.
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

            // Dispatches to the processor's known-server-removed handler.
            processor.ProcessKnownServerRemoved(this);
        }
    }
}
