using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event args for conveying a a request to set a database
    /// as being the destination for execution in an editor.  This is required
    /// since a USE command is executed which requires control of the editor to
    /// do this.  Usually this is handled by the containing dialog (if this control
    /// sits in such form)
    /// </summary>
    public class DatabaseContextSetEventArgs : DatabasesTreeViewRegistrationActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseContextSetEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group the registration is in.</param>
        /// <param name="registration">The registration.</param>
        public DatabaseContextSetEventArgs(GroupEntry group, string registration)
            : base(group, registration)
        {
        }
    }
}
