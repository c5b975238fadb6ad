using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree registration had a connectivity check started.  The
    /// differentiator between this and other registration events is that this one is not data modifying
    /// </summary>
    public class DatabasesTreeRegistrationConnectivityCheckingEventArgs : DatabasesTreeRegistrationEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationConnectivityCheckingEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="registrationGroup">The registration group.</param>
        public DatabasesTreeRegistrationConnectivityCheckingEventArgs(string connectionDetails, GroupEntry registrationGroup)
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
            // The start of a connectivity check is not a data modification.
            get { return false; }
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

            // Dispatches to the processor's registration connectivity-checking handler.
            processor.ProcessRegistrationConnectivityChecking(this);
        }
    }
}
