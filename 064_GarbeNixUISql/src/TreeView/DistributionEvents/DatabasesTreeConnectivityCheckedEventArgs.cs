using System;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying DatabasesTree connectivity checking has finished being executed
    /// </summary>
    public class DatabasesTreeConnectivityCheckedEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Not a data modification: this only reports the end of a check and leaves the tree
            // structure unchanged.
            get { return false; }
        }

        /// <summary>
        /// Dispatches the specific event type using an operational processor
        /// </summary>
        /// <param name="processor">The processor.</param>
        public override void Process(IDistributionEventProcessor processor)
        {
            // A null processor is rejected instead of failing with a null reference on the
            // dispatch below.
            if (processor == null)
            {
                throw new ArgumentNullException("processor");
            }

            // This is double dispatch: each event type calls its own processor method, so no type
            // switch is needed when an event is handled.
            processor.OnConnectivityChecked(this);
        }
    }
}
