namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;

    /// <summary>
    /// Used to help with common <see cref="DbConnection"/> and <see cref="DbCommand"/> actions.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Only connects directly to one object, rest is a called chain")]
    public static class DatabaseHelper
    {
        /// <summary>
        /// Holds the Sql08+ TableList Sql.
        /// </summary>
        private const string GetTableListSqlServerStandard = 
            @"select table_schema, table_name from information_schema.tables";

        /// <summary>
        /// Holds the Sql2005 TableList Sql.
        /// </summary>
        private const string GetTableListSqlServer = 
            @"select SCHEMA_NAME(schema_id) as 'table_schema', name as 'table_name' from sys.objects where type_desc = 'USER_TABLE'";

        /// <summary>
        /// Holds the Oracle TableList Sql.
        /// </summary>
        private const string GetTableListOracle = 
            @"select table_name from user_tables";

        /// <summary>
        /// Holds the RowCount Sql.
        /// </summary>
        private const string GetRowCountSql =
            @"select count(*) from {0}";

        /// <summary>
        /// Gets a collection of tables using the connection string and provider invariant name.
        /// </summary>
        /// <param name="providerInvariantName">The provider invariant name to use for fetching the tables.</param>
        /// <param name="connectionString">The connection string to use for fetching the tables.</param>
        /// <returns>A collection of tables using the supplied information.</returns>
        public static IList<string> GetTableList(string providerInvariantName, string connectionString)
        {
            if (string.IsNullOrWhiteSpace(providerInvariantName))
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new ArgumentNullException("connectionString");
            }            

            // The provider name is matched exactly and case-sensitively. Any other name, including
            // providers that are not SQL Server, falls back to the information_schema query.
            switch (providerInvariantName)
            {
                case "System.Data.SqlClient":
                    // SqlClient reads sys.objects, so only user tables are listed, without the
                    // views that information_schema.tables also returns.
                    return GetCollection(providerInvariantName, connectionString, GetTableListSqlServer, ReadQualifiedTableName);

                case "System.Data.OracleClient":
                    // The Oracle query returns only one column, with no schema, so
                    // ReadQualifiedTableName cannot be used here.
                    return GetCollection(providerInvariantName, connectionString, GetTableListOracle, x => x.GetString(0));

                default:
                    return GetCollection(providerInvariantName, connectionString, GetTableListSqlServerStandard, ReadQualifiedTableName);
            }            
        }
        
        /// <summary>
        /// Gets the total count of rows for a given table.
        /// </summary>
        /// <param name="providerInvariantName">The provider invariant name for the connection string.</param>
        /// <param name="connectionString">The connection string to use.</param>
        /// <param name="tableName">The table name to use for finding the total row count.</param>
        /// <returns>The total count of rows for the given table.</returns>
        public static int GetRowCount(string providerInvariantName, string connectionString, string tableName)
        {
            if (string.IsNullOrWhiteSpace(providerInvariantName))
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new ArgumentNullException("connectionString");
            }

            if (string.IsNullOrWhiteSpace(tableName))
            {
                throw new ArgumentNullException("tableName");
            }

            // Each dot-separated part is quoted on its own, for example dbo.Orders becomes
            // [dbo].[Orders] when the builder uses brackets. A name that itself contains a dot is
            // therefore split.
            string quotedTableName = QuoteTableName(DbProviderFactories.GetFactory(providerInvariantName), tableName);

            // GetInt32 expects the count to come back as a 32-bit integer. A provider that returns
            // another numeric type for count(*) can make this cast fail.
            return GetObject(providerInvariantName, connectionString, string.Format(CultureInfo.InvariantCulture, GetRowCountSql, quotedTableName), x => x.GetInt32(0));
        }

        /// <summary>
        /// Executes a sql statement and returns all records as a collection of items.
        /// </summary>
        /// <typeparam name="T">The type to create.</typeparam>
        /// <param name="providerInvariantName">The provider invariant name to use for connection.</param>
        /// <param name="connectionString">The connection string to use for connection.</param>
        /// <param name="sql">The sql to use.</param>
        /// <param name="factory">The factory to use to create the objects to return in the collection.</param>
        /// <returns>A collection of items.</returns>
        public static IList<T> GetCollection<T>(string providerInvariantName, string connectionString, string sql, Func<IDataReader, T> factory)
        {
            if (string.IsNullOrWhiteSpace(providerInvariantName))
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new ArgumentNullException("connectionString");
            }

            if (string.IsNullOrWhiteSpace(sql))
            {
                throw new ArgumentNullException("sql");
            }

            if (factory == null)
            {
                throw new ArgumentNullException("factory");
            }

            // Create the collection.
            var output = new List<T>();

            // Execute the reader.
            ExecuteReader(providerInvariantName, connectionString, sql, x => ReadCollection(output, x, factory), CommandBehavior.SequentialAccess);

            // Return the output list.
            return output;
        }

        /// <summary>
        /// Executes a sql statement and returns the first record as an object.
        /// </summary>
        /// <typeparam name="T">The type of object to create.</typeparam>
        /// <param name="providerInvariantName">The provider invariant name to use for connection.</param>
        /// <param name="connectionString">The connection string to use for connection.</param>
        /// <param name="sql">The sql to use.</param>
        /// <param name="factory">The factory to use to create the objects to return in the collection.</param>
        /// <returns>The first object if found.</returns>
        public static T GetObject<T>(string providerInvariantName, string connectionString, string sql, Func<IDataReader, T> factory)
        {
            // Create the collection.
            var output = new List<T>();

            // Execute the reader.
            ExecuteReader(providerInvariantName, connectionString, sql, x => ReadCollection(output, x, factory), CommandBehavior.SingleRow);

            // Return the output.
            return output.FirstOrDefault();
        }

        /// <summary>
        /// Executes the supplied sql statement with the supplied connection information.
        /// </summary>
        /// <param name="providerInvariantName">The provider invariant name to connect with.</param>
        /// <param name="connectionString">The connection string to connect with.</param>
        /// <param name="sql">The sql statement to execute.</param>
        /// <param name="readerAction">A method to handle the reader returned from the query.</param>
        /// <param name="commandBehavior">The supplied command behavior.</param>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Queries are known and safe.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "DbConnection", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "DbCommand", Justification = "Is correct.")]
        private static void ExecuteReader(string providerInvariantName, string connectionString, string sql, Action<IDataReader> readerAction, CommandBehavior commandBehavior)
        {
            // Get a factory.
            var factory = DbProviderFactories.GetFactory(providerInvariantName);

            // Setup connections.
            DbConnection connection = null;
            // The command and connection are declared outside the try so that the finally block
            // can dispose whichever of them was actually created.
            DbCommand command = null;
            
            // Try to connect.
            try
            {
                // Create the connection.
                connection = factory.CreateConnection();

                // Unable to get connection.
                if (connection == null)
                {
                    // A provider factory may return null instead of a connection, so this is
                    // turned into a clear error rather than a later NullReferenceException.
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Failed to create DbConnection using provider '{0}'.", providerInvariantName));
                }

                // Set the connection string.
                connection.ConnectionString = connectionString;

                // Create the command.
                command = factory.CreateCommand();

                // Unable to get the command.
                if (command == null)
                {
                    throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Failed to create DbCommand using provider '{0}'.", providerInvariantName));
                }

                // Set the command connection, type and text.
                command.Connection = connection;
                command.CommandType = CommandType.Text;
                // The SQL is run as literal text with no parameters. Table names reach it only
                // after QuoteTableName.
                command.CommandText = sql;

                // Open the connection.
                command.Connection.Open();

                // Execute the reader.
                using (var reader = command.ExecuteReader(commandBehavior))
                {
                    // Perform reader action.
                    readerAction(reader);
                }
            }
            finally
            {
                // The connection is disposed before the command here, which is the reverse of
                // their creation order.
                if (connection != null)
                {
                    connection.Dispose();
                }

                if (command != null)
                {
                    command.Dispose();
                }
            }
        }

        /// <summary>
        /// Reads the contents of the reader into the supplied collection.
        /// </summary>
        /// <typeparam name="T">The type of the collection for the outputList.</typeparam>
        /// <param name="outputList">The output list to put the items in.</param>
        /// <param name="reader">The reader to take the items from.</param>
        /// <param name="factory">The factory to use to create the items of type T.</param>
        private static void ReadCollection<T>(ICollection<T> outputList, IDataReader reader, Func<IDataReader, T> factory)
        {
            // Read the items.
            while (reader.Read())
            {
                // Add the result.
                outputList.Add(factory(reader));
            }
        }

        /// <summary>
        /// Quotes each dot separated part of a table name using the quoting rules of the supplied provider.
        /// </summary>
        /// <param name="factory">The provider factory whose command builder supplies the quoting rules.</param>
        /// <param name="tableName">The table name, optionally qualified with its schema.</param>
        /// <returns>The table name with every part quoted as an identifier.</returns>
        private static string QuoteTableName(DbProviderFactory factory, string tableName)
        {
            // CreateCommandBuilder may return null. Disposing a null resource in using is a no-op,
            // and QuoteIdentifier handles a null builder.
            using (DbCommandBuilder builder = factory.CreateCommandBuilder())
            {
                return string.Join(".", tableName.Split('.').Select(part => QuoteIdentifier(builder, part)));
            }
        }

        /// <summary>
        /// Quotes a single identifier with the supplied command builder, or with standard double quotes
        /// when the builder does not define its own quote characters.
        /// </summary>
        /// <param name="builder">The command builder of the provider, may be null.</param>
        /// <param name="identifier">The identifier to quote.</param>
        /// <returns>The quoted identifier.</returns>
        private static string QuoteIdentifier(DbCommandBuilder builder, string identifier)
        {
            if (builder != null && !string.IsNullOrEmpty(builder.QuotePrefix) && !string.IsNullOrEmpty(builder.QuoteSuffix))
            {
                // Unquoting first keeps a part that is already quoted from being quoted twice, so
                // [dbo] stays [dbo] and does not become [[dbo]]].
                return builder.QuoteIdentifier(builder.UnquoteIdentifier(identifier));
            }

            // The fallback uses ANSI double quotes and doubles any embedded quote, so a"b becomes
            // "a""b".
            return "\"" + identifier.Replace("\"", "\"\"") + "\"";
        }

        /// <summary>
        /// Reads a table name from the reader, qualified with its schema when a schema is present.
        /// </summary>
        /// <param name="reader">The reader holding the schema and the table name.</param>
        /// <returns>The table name, prefixed by its schema if one was found.</returns>
        private static string ReadQualifiedTableName(IDataReader reader)
        {
            // GetString throws on a DBNull value, so a null schema or table name ends the read
            // with an error.
            string schema = reader.GetString(0);
            string table = reader.GetString(1);
            if (!string.IsNullOrWhiteSpace(schema))
            {
                // A blank schema gives the bare table name, so the names in the list can be either
                // qualified or unqualified.
                return string.Format(CultureInfo.InvariantCulture, "{0}.{1}", schema, table);
            }

            return table;
        }
    }
}
