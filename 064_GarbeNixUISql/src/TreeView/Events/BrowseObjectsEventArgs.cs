using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting an object browser
    /// </summary>
    public class BrowseObjectsEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BrowseObjectsEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="registration">The registration string.</param>
        public BrowseObjectsEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
