using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for asking for direct execution on all databases, and the
    /// ability to select which ones must be hit, for a given group
    /// </summary>
    public class SelectiveExecuteOnGroupEventArgs : DatabasesTreeViewGroupActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SelectiveExecuteOnGroupEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        public SelectiveExecuteOnGroupEventArgs(GroupEntry group)
            : base(group)
        {
        }
    }
}
