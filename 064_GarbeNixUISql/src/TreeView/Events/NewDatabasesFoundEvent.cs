using System;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// A notification of the addition of one or more databases under a server
    /// </summary>
    public class NewDatabasesFoundEvent : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NewDatabasesFoundEvent"/> class.
        /// </summary>
        /// <param name="databaseNames">The database names.</param>
        public NewDatabasesFoundEvent(string databaseNames)
        {
            // Holds every found name in one string, in the same way as DatabasesRemovedEvent.
            DatabaseNames = databaseNames;
        }

        /// <summary>
        /// Gets the database names.
        /// </summary>
        /// <value>The database names.</value>
        public string DatabaseNames { get; private set; }
    }
}
