using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event Args for conveying a request to set a database as the default
    /// database for editor.  This will have to affect an editor window but
    /// must also call actions against the TreeView (if the editor cannot be set)
    /// </summary>
    public class DatabaseDefaultContextSetEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseDefaultContextSetEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="registration">The registration.</param>
        public DatabaseDefaultContextSetEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
