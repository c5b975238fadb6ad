using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Arguments for soliciting direct execution on all known databases under 
    /// a known server, with the ability to select those affected
    /// </summary>
    public class SelectiveExecuteOnServerEventArgs : DatabasesTreeViewServerActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SelectiveExecuteOnServerEventArgs"/> class.
        /// </summary>
        /// <param name="serverRecord">The server record.</param>
        public SelectiveExecuteOnServerEventArgs(KnownServerRecord serverRecord)
            : base(serverRecord)
        {
        }
    }
}
