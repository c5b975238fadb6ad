using System;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// A notification of the removal of one or more databases under a server
    /// </summary>
    public class DatabasesRemovedEvent : EventArgs
    {
        private readonly string _databaseNames;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesRemovedEvent"/> class.
        /// </summary>
        /// <param name="databaseNames">The database names.</param>
        public DatabasesRemovedEvent(string databaseNames)
        {
            // Holds every affected name in one string; the format of that string is decided by
            // whoever raises the event.
            _databaseNames = databaseNames;
        }

        /// <summary>
        /// Gets the database names.
        /// </summary>
        /// <value>The database names.</value>
        public string DatabaseNames
        {
            get
            {
                return _databaseNames;
            }
        }
    }
}
