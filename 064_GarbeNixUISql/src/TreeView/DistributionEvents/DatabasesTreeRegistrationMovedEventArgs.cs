using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree registration was moved
    /// </summary>
    public class DatabasesTreeRegistrationMovedEventArgs : DatabasesTreeRegistrationEventArgs
    {
        /// <summary>
        /// Gets the old registration group.
        /// </summary>
        /// <value>The old registration group.</value>
        public GroupEntry OldRegistrationGroup { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationMovedEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="newRegistrationGroup">The new registration group.</param>
        /// <param name="oldRegistrationGroup">The old registration group.</param>
        public DatabasesTreeRegistrationMovedEventArgs(string connectionDetails, GroupEntry newRegistrationGroup, GroupEntry oldRegistrationGroup)
            : base(connectionDetails, newRegistrationGroup)
        {
            // The base class holds the new group, and this property holds the group the
            // registration came from.
            OldRegistrationGroup = oldRegistrationGroup;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Moving a registration counts as a data modification.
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

            // Dispatches to the processor's registration-moved handler.
            processor.ProcessRegistrationMoved(this);
        }
    }
}
