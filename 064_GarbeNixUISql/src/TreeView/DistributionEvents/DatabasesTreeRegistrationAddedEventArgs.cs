using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree registration was added
    /// </summary>
    public class DatabasesTreeRegistrationAddedEventArgs : DatabasesTreeRegistrationEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationAddedEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details affected.</param>
        /// <param name="registrationGroup">The registration group.</param>
        public DatabasesTreeRegistrationAddedEventArgs(string connectionDetails, GroupEntry registrationGroup)
            : base(connectionDetails, registrationGroup)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Adding a registration counts as a data modification.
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

            // Dispatches to the processor's registration-added handler.
            processor.ProcessRegistrationAdded(this);
        }
    }
}
