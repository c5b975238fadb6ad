using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree known server record was added or updated
    /// </summary>
    public class DatabasesTreeKnownServerAddedEventArgs : DatabasesTreeKnownServerEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerAddedEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        public DatabasesTreeKnownServerAddedEventArgs(KnownServerRecord knownServer)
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
            // The same event covers both adding and updating a known server, and both count as
            // data modifications.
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

            // Dispatches to the processor's known-server-added handler.
            processor.ProcessKnownServerAdded(this);
        }
    }
}
