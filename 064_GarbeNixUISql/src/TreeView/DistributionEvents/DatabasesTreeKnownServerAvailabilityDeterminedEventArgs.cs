using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A package that says that one a known server's availability was determined
    /// </summary>
    public class DatabasesTreeKnownServerAvailabilityDeterminedEventArgs : DatabasesTreeKnownServerEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerAvailabilityDeterminedEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        public DatabasesTreeKnownServerAvailabilityDeterminedEventArgs(KnownServerRecord knownServer)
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
            // Availability is a status and not a change to the structure, so this is not a data
            // modification.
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

            // Dispatches to the processor's availability-determined handler.
            processor.ProcessKnownServerAvailabilityDetermined(this);
        }
    }
}
