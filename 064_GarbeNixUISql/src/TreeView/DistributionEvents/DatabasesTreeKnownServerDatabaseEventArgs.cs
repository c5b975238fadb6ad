using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A base packaged event that has the idea of a databse under a server
    /// for the DatabasesTree
    /// </summary>
    public abstract class DatabasesTreeKnownServerDatabaseEventArgs : DatabasesTreeKnownServerEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeKnownServerDatabaseEventArgs"/> class.
        /// </summary>
        /// <param name="knownServer">The known server.</param>
        /// <param name="databaseName">Name of the database.</param>
        protected DatabasesTreeKnownServerDatabaseEventArgs(KnownServerRecord knownServer, string databaseName)
            : base(knownServer)
        {
            // The database name is not checked. The server record is held by the base class.
            DatabaseName = databaseName;
        }

        /// <summary>
        /// Gets the name of the database.
        /// </summary>
        /// <value>The name of the database.</value>
        public string DatabaseName { get; private set; }
    }
}
