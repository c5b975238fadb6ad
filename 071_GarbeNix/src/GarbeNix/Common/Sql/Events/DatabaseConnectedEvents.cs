/*
 * Defines event argument types that carry a connection string or a returned row count, plus
 * description events for database activity. DatabaseConnectingEvent and DatabaseConnectedEvent
 * pass a resource text and the connection string to DatabaseEvent. DatabaseEvent builds its
 * description by parsing the connection string with SqlConnectionStringBuilder and joining the
 * text and RepresentativeName() with a single space.
 */
using System;
using System.Data.SqlClient;
using BatchRunner;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.Common.Sql.Events
{
    [Serializable]
    public class DatabaseConnectionDetailsEventArgs : EventArgs
    {
        public DatabaseConnectionDetailsEventArgs(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }
    }

    public class RowsReturnedEvent : EventArgs
    {
        public RowsReturnedEvent(int rowsReturned)
        {
            RowsReturned = rowsReturned;
        }

        public int RowsReturned { get; private set; }
    }

    public class DatabaseConnectedEvent : DatabaseEvent
    {
        public DatabaseConnectedEvent(string connectionString)
            : base(GridResources.DatabaseConnectedEvent_ConnectedTo, connectionString)
        {
        }
    }

    public class DatabaseConnectingEvent : DatabaseEvent
    {
        public DatabaseConnectingEvent(string connectionString)
            : base(GridResources.DatabaseConnectingEvent_ConnectingTo, connectionString)
        {
        }
    }

    public class DatabaseEvent : DescriptionEvent
    {
        public DatabaseEvent(string eventDescription, string connectionString)
            : base(string.Concat(eventDescription, " ", new SqlConnectionStringBuilder(connectionString).RepresentativeName()))
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }

        /// <summary>
        /// Parses the stored connection string again on every read; the result is not cached.
        /// </summary>
        public string RepresentativeName
        {
            get { return new SqlConnectionStringBuilder(ConnectionString).RepresentativeName(); }
        }
    }
}
