using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// Base class for packaging DatabasesTree events that involve a Group which is
    /// a discrete data structure in it's own right in the UI and data structures
    /// </summary>
    public abstract class DatabasesTreeGroupEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeGroupEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        protected DatabasesTreeGroupEventArgs(GroupEntry group)
        {
            // A null group is not rejected here.
            Group = group;
        }

        /// <summary>
        /// Gets the group.
        /// </summary>
        /// <value>The group.</value>
        public GroupEntry Group { get; private set; }
    }
}
