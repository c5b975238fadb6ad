using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting direct execution on a known database
    /// </summary>
    public class ExecuteOnDatabaseEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExecuteOnDatabaseEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="registration">The registration string.</param>
        public ExecuteOnDatabaseEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
