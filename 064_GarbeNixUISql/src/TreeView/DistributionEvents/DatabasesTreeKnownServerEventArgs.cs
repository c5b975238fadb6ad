using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A base packaged event indicating the KnownServerRecord is a vital part
    /// of the event
    /// </summary>
    public abstract class DatabasesTreeKnownServerEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        protected DatabasesTreeKnownServerEventArgs(KnownServerRecord knownServer)
        {
            // The record is stored as given, not copied, so later changes to it are visible to
            // processors.
            KnownServer = knownServer;
        }

        /// <summary>
        /// Gets the known server.
        /// </summary>
        /// <value>The known server.</value>
        public KnownServerRecord KnownServer { get; private set; }
    }
}
