using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting direct execution on all known databases under a known server
    /// </summary>
    public class ExecuteOnServerEventArgs : DatabasesTreeViewServerActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExecuteOnServerEventArgs"/> class.
        /// </summary>
        /// <param name="serverRecord">The server record.</param>
        public ExecuteOnServerEventArgs(KnownServerRecord serverRecord)
            : base(serverRecord)
        {
        }
    }
}
