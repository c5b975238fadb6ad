namespace GarbeNix.Common.Providers.Ssrs
{
    using System.Diagnostics.CodeAnalysis;
	using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Linq;
    using Models;

	/// <summary>
    /// List databases for a given server.
    /// </summary>
    public static class SqlDatabaseEnumerator
    {
        /// <summary>
        /// Query to list databases.
        /// </summary>
        private const string ListDatabasesQuery = @"SELECT [name] FROM sys.databases";

        /// <summary>
        /// Query to list tables for a database.
        /// </summary>
        private const string ListTablesForDatabaseQuery = @"SELECT [name] FROM [{0}].[sys].[objects] WHERE [name] = '{1}' AND [type] = 'V'";

        /// <summary>
        /// The name of the Ssrs database view used to determine the disable checkbox
        /// </summary>
        private const string DbViewName = "ExecutionLog2";

        /// <summary>
        /// Lists databases for this server.
        /// </summary>
        /// <param name="databaseServer">The database server.</param>
        /// <param name="instanceName">Name of the instance.</param>
        /// <returns>List of databases related to the database server.</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "The database names come from a SQL server and not a user.")]
        public static IEnumerable<Database> LoadDatabases(DatabaseServer databaseServer, string instanceName)
        {
            if (databaseServer == null)
            {
                throw new ArgumentNullException("databaseServer");
            }

            var databases = new List<Database>();

            try
            {
                using (var connection = new SqlConnection(databaseServer.FormulateConnectionString(instanceName)))
                {
                    using (var command = connection.CreateCommand())
                    {
                        // Fifteen seconds covers the database list query and every per-database
                        // view lookup on the same command.
                        command.CommandTimeout = 15;
                        command.CommandType = System.Data.CommandType.Text;
                        command.CommandText = ListDatabasesQuery;

                        var list = new List<Database>();
                        // The connection is created just above, so it is always closed here; the
                        // check guards only against reordering.
                        if (connection.State == System.Data.ConnectionState.Closed)
                        {
                            connection.Open();
                        }

                        // The reader must be disposed before the same connection runs the
                        // per-database queries below, since only one open reader is allowed.
                        using (var reader = command.ExecuteReader(System.Data.CommandBehavior.SequentialAccess))
                        {
                            while (reader.Read())
                            {
                                // Null names are skipped rather than stored as an empty database
                                // name.
                                if (reader.FieldCount > 0 && !reader.IsDBNull(0))
                                {
                                    list.Add(new Database(databaseServer) { DatabaseName = reader.GetString(0) });
                                }
                            }
                        }

                        for (int i = 0; i < list.Count; i++)
                        {
                            // Closing brackets are doubled so a database name containing ']' stays
                            // inside the bracketed identifier; for example "a]b" becomes [a]]b].
                            command.CommandText = string.Format(CultureInfo.InvariantCulture, ListTablesForDatabaseQuery, list[i].DatabaseName.Replace("]", "]]"), DbViewName);
                            // A database without the view returns no row, so ExecuteScalar gives
                            // null and the cast leaves s null.
                            string s = command.ExecuteScalar() as string;
                            // A database is disabled unless it holds a view named ExecutionLog2,
                            // meaning it is not a report-server catalog.
                            list[i].IsDisabled = string.IsNullOrEmpty(s) || string.Compare(s, DbViewName, StringComparison.OrdinalIgnoreCase) != 0;
                        }

                        // The results are added only after every lookup succeeds, so any
                        // exception leaves no partial result.
                        databases.AddRange(list);
                    }
                }
            }
            catch (FormatException)
            {
            }
            catch (ArgumentOutOfRangeException)
            {
            }
            catch (ArgumentNullException)
            {
            }
            catch (ArgumentException)
            {
            }
            catch (SqlException)
            {
                throw;
            }
            catch (TimeoutException)
            {
            }

            // SQL Server errors propagate to the caller; an empty sequence otherwise means either
            // no databases or an argument failure that was swallowed above.
            return databases.AsEnumerable();
        }
    }
}
