using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event Args for requesting a new editor with an existing database
    /// context affected from a given registration
    /// </summary>
    public class OpenNewEditorWithDatabaseContextEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OpenNewEditorWithDatabaseContextEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="registration">The registration.</param>
        public OpenNewEditorWithDatabaseContextEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
