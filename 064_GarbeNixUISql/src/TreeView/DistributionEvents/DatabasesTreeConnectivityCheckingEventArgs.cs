using System;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying DatabasesTree connectivity checks have started was fired
    /// </summary>
    public class DatabasesTreeConnectivityCheckingEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Not a data modification: this only reports the start of a check.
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

            // Dispatches to the processor's checking-started handler.
            processor.OnConnectivityChecking(this);
        }
    }
}
