using System;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// Base class for DatabasesTreeView events.  This class uses the IDistributionEventProcessor
    /// to provide for the action by derived classes
    /// </summary>
    public abstract class DatabasesTreeEventArgs : EventArgs
    {
        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is data modification event; otherwise, <c>false</c>.
        /// </value>
        public abstract bool IsDataModificationEvent { get; }

        /// <summary>
        /// Dispatches the specific event type using an operational processor
        /// </summary>
        /// <param name="processor">The processor.</param>
        public abstract void Process(IDistributionEventProcessor processor);
    }
}
