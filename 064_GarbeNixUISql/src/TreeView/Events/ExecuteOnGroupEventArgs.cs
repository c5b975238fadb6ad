using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting direct execution on all databases/servers under a group
    /// </summary>
    public class ExecuteOnGroupEventArgs : DatabasesTreeViewGroupActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExecuteOnGroupEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        public ExecuteOnGroupEventArgs(GroupEntry group)
            : base(group)
        {
        }
    }
}
