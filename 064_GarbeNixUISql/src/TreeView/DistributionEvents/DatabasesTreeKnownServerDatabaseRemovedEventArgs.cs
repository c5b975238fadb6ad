using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree known server database was removed
    /// </summary>
    public class DatabasesTreeKnownServerDatabaseRemovedEventArgs : DatabasesTreeKnownServerDatabaseEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerDatabaseRemovedEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        /// <param name="databaseName">Name of the database.</param>
        public DatabasesTreeKnownServerDatabaseRemovedEventArgs(KnownServerRecord knownServer, string databaseName)
            : base(knownServer, databaseName)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Removing a database counts as a data modification.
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

            // Dispatches to the processor's known-database-removed handler.
            processor.ProcessKnownDatabaseRemoved(this);
        }
    }
}
