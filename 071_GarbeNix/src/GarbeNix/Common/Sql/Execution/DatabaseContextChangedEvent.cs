namespace GarbeNix.Common.Sql.Execution
{
    using System;

    /// <summary>
    /// Event args for when the database in a SQL connection has changed.
    /// </summary>
    public class DatabaseContextChangedEvent : EventArgs
    {
        /// <summary>
        /// Backing field for <see cref="FinalDatabase"/>.
        /// </summary>
        private string _finalDatabase;

        /// <summary>
        /// Backing field for <see cref="InitialContext"/>.
        /// </summary>
        private string _initialContext;

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseContextChangedEvent"/> class.
        /// </summary>
        /// <param name="finalDatabase">The database that has been switched to.</param>
        /// <param name="initialContext">The database that the event occurred in.</param>
        public DatabaseContextChangedEvent(string finalDatabase, string initialContext)
        {
            // The constructor takes the final database first and the initial one second, the
            // reverse of the natural order, so callers must pass arguments in this order.
            FinalDatabase = finalDatabase;
            InitialContext = initialContext;
        }

        /// <summary>
        /// Gets the final database (the one that has been switch to.)
        /// </summary>
        public string FinalDatabase
        {
            get { return _finalDatabase; }
            private set { _finalDatabase = value; }
        }

        /// <summary>
        /// Gets the database that the event occurred in.
        /// </summary>
        public string InitialContext
        {
            get { return _initialContext; }
            private set { _initialContext = value; }
        }
    }
}
