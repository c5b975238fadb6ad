using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree registration was set as default
    /// </summary>
    public class DatabasesTreeRegistrationSetAsDefaultEventArgs : DatabasesTreeRegistrationEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationSetAsDefaultEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="registrationGroup">The registration group.</param>
        public DatabasesTreeRegistrationSetAsDefaultEventArgs(string connectionDetails, GroupEntry registrationGroup)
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
            // Setting a registration as the default counts as a data modification.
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

            // Dispatches to the processor's registration set-as-default handler.
            processor.ProcessRegistrationSetAsDefault(this);
        }
    }
}
