using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree registration was edited
    /// </summary>
    public class DatabasesTreeRegistrationEditedEventArgs : DatabasesTreeRegistrationEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationEditedEventArgs"/> class.
        /// </summary>
        /// <param name="oldConnectionDetails">The old connection details.</param>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="registrationGroup">The registration group.</param>
        public DatabasesTreeRegistrationEditedEventArgs(string oldConnectionDetails, string connectionDetails, GroupEntry registrationGroup)
            : base(connectionDetails, registrationGroup)
        {
            // The old string is kept so a processor can find the entry under its previous value.
            // The base class holds only the new one.
            OldConnectionDetails = oldConnectionDetails;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Editing a registration counts as a data modification.
            get { return true; }
        }

        /// <summary>
        /// Gets the old connection details.
        /// </summary>
        /// <value>The old connection details.</value>
        public string OldConnectionDetails { get; private set; }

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

            // Dispatches to the processor's registration-edited handler.
            processor.ProcessRegistrationEdited(this);
        }
    }
}
