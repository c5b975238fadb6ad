using System;
using System.Linq;
using Garvibex.SchemaEngine.Container;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// Pairs a loaded schema container with the connection details it was loaded from, so the cache
    /// can match a later connection to it. Both values are fixed at construction.
    /// </summary>
    public class SchemaCacheDetails
    {
        private readonly SchemaContainer _container;
        private readonly string _connectionDetails;

        #region Properties

        public SchemaContainer Container { get { return _container; } }
        public string ConnectionDetails { get { return _connectionDetails; } }

        #endregion

        public SchemaCacheDetails(SchemaContainer container, string connectionDetails)
        {
            _container = container;
            _connectionDetails = connectionDetails;
        }
    }

    /// <summary>
    /// Sent to observers once a schema load ends, whether it succeeded or failed. The constructor
    /// stores every argument as given and does not check that they agree with one another.
    /// </summary>
    public class SchemaLoadedEvent : EventArgs
    {
        /// <summary>
        /// Gets a value indicating if the schema container was loaded from cache or 
        /// loaded from a server connection.
        /// </summary>
        public bool Cached { get; private set; }
        /// <summary>
        /// Gets the exception if the schema failed to load.
        /// </summary>
        public Exception Exception { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the schema loaded successfully.
        /// </summary>
        public bool Succeeded { get; private set; }
        /// <summary>
        /// Gets the error message when the schema is not loaded.
        /// </summary>
        public string ErrorMessage { get; private set; }
        /// <summary>
        /// Gets the SchemaContainer which was loaded.
        /// </summary>
        public SchemaContainer Container { get; private set; }
        /// <summary>
        /// Gets whether the schema is to be loaded as the primary schema for the app or VS. 
        /// </summary>
        public bool AsPrimary { get; private set; }

        /// <summary>
        /// Creates a new Schema loaded event in one of two possible configurations:
        /// Success and Failed
        /// if Success, the SchemaContainer should be supplied and the cached parameter set appropriately.
        /// if Failed, the ErrorMessage should be supplied.
        /// </summary>
        /// <param name="container">The connection schema information (only on success).</param>
        /// <param name="succeeded">Whether the schema loaded succeeded.</param>
        /// <param name="cached">Whether the schema is cached, true for cached, false for server connection.</param>
        /// <param name="asPrimary">Whether the schema should be loaded as the app's primary schema.</param>
        /// <param name="errorMessage">The error message to return to observers.</param>
        /// <param name="exception">The loading exception If present.</param>
        public SchemaLoadedEvent(SchemaContainer container, bool succeeded, bool cached, bool asPrimary, string errorMessage, Exception exception)
        {
            Succeeded = succeeded;
            Cached = cached;
            ErrorMessage = errorMessage;
            Container = container;
            AsPrimary = asPrimary;
            Exception = exception;
        }
    }

    /// <summary>
    /// Sent when a schema load starts. AsPrimary tells a full load apart from extending the current
    /// schema with another server or database.
    /// </summary>
    public class SchemaLoadingEvent : EventArgs
    {
        public string DatabaseName { get; private set; }
        public string ServerName { get; private set; }
        public bool AsPrimary { get; private set; }

        public SchemaLoadingEvent(string databaseName, string serverName, bool asPrimary)
        {
            DatabaseName = databaseName;
            ServerName = serverName;
            AsPrimary = asPrimary;
        }

        /// <summary>
        /// The primary load always names both parts. For an extension, an empty server or database
        /// is left out, so a null ServerName with DatabaseName "Sales" gives "Extending schema with
        /// database Sales".
        /// </summary>
        public override string ToString()
        {
            if (AsPrimary)
            {
                return "Loading schema for " + ServerName + "." + DatabaseName;
            }

            // When both names are empty this branch runs, so the text ends with no database name.
            if (string.IsNullOrEmpty(ServerName))
            {
                return "Extending schema with database " + DatabaseName;
            }

            if (string.IsNullOrEmpty(DatabaseName))
            {
                return "Extending schema with server " + ServerName;
            }

            return "Extending schema with database " + ServerName + "." + DatabaseName;
        }
    }
}
