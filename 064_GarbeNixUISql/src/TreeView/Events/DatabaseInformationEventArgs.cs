using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting a database information display
    /// </summary>
    public class DatabaseInformationEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseInformationEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="registration">The registration string.</param>
        public DatabaseInformationEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
