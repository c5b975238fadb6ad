/*
 * Runs SQL text against a database chosen by ADO.NET provider invariant name and connection
 * string, and returns the result as a grid collection, a single scalar, a list of column
 * descriptions, or nothing. Three of the public methods split the text into "GO" batches and run
 * each batch as many times as its repetition count; LoadColumns runs the text as one command.
 * Every execution ends in the private ExecuteCommand overload that takes a command delegate. That
 * overload resolves the provider factory, validates the connection string, opens a new connection
 * and command for that single execution, and hands the command to the delegate. The reader
 * overload wraps this with a sequential-access data reader that is disposed once the delegate
 * returns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using GarbeNix.Common.Sql.Batching;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Helper
{
    /// <summary>
    /// Provides methods for loading a grid collection from a database.
    /// </summary>
    public static class GridCollectionLoader
    {
        /// <summary>
        /// Loads the grid from the specified command text.
        /// </summary>
        /// <param name="providerInvariantName">Name of the provider invariant.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="commandText">The command text.</param>
        /// <param name="diskBased">if set to <c>true</c> [disk based].</param>
        /// <param name="timeout">The timeout.</param>
        /// <returns>
        /// The grid collection.
        /// </returns>
        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        public static GridCollection LoadGrid(
            string providerInvariantName,
            string connectionString,
            string commandText,
            bool diskBased,
            int timeout)
        {
            // Null arguments are rejected before any parsing or database work, so they fail with
            // ArgumentNullException instead of failing inside the provider or the batch parser.
            if (providerInvariantName == null)
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (connectionString == null)
            {
                throw new ArgumentNullException("connectionString");
            }

            if (commandText == null)
            {
                throw new ArgumentNullException("commandText");
            }

            // One collection is created up front and shared by every batch and repetition, so rows
            // from all executions accumulate into the same result.
            var result = new GridCollection(diskBased);
            // Each parsed batch supplies the SQL to run and a repetition count, used by the loop
            // below.
            var commandBatches = BatchParser.ParseBatches(commandText, "GO");

            foreach (var commandBatch in commandBatches)
            {
                // Each repetition is a separate execution with its own connection; for example, a
                // batch with a repetition count of 3 adds three result sets to the collection.
                for (int count = 0; count < commandBatch.RepetitionCount; count++)
                {
                    ExecuteCommand(
                        providerInvariantName,
                        connectionString,
                        commandBatch.BatchSql,
                        timeout,
                        reader =>
                        {
                            // The rows are added to the shared collection inside the delegate
                            // because the reader is disposed as soon as the delegate returns; the
                            // returned 1 only satisfies the generic return type and is discarded.
                            result.AddFromDataReader(reader, diskBased);
                            return 1;
                        });
                }
            }

            // Returned even when no batch ran, in which case the collection is still the empty one
            // created above.
            return result;
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="providerInvariantName">Name of the provider invariant.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="commandText">The command text.</param>
        /// <param name="timeout">The timeout.</param>
        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        public static void ExecuteCommand(
            string providerInvariantName,
            string connectionString,
            string commandText,
            int timeout)
        {
            if (providerInvariantName == null)
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (connectionString == null)
            {
                throw new ArgumentNullException("connectionString");
            }

            if (commandText == null)
            {
                throw new ArgumentNullException("commandText");
            }

            // Uses the same batching and repetition rules as LoadGrid, but the value from
            // ExecuteNonQuery for each execution is discarded.
            var commandBatches = BatchParser.ParseBatches(commandText, "GO");

            foreach (var commandBatch in commandBatches)
            {
                for (int count = 0; count < commandBatch.RepetitionCount; count++)
                {
                    ExecuteCommand(
                        providerInvariantName,
                        connectionString,
                        commandBatch.BatchSql,
                        timeout,
                        command => command.ExecuteNonQuery());
                }
            }
        }

        /// <summary>
        /// Executes the specified scalar command.
        /// </summary>
        /// <param name="providerInvariantName">Name of the provider invariant.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="commandText">The command text.</param>
        /// <param name="timeout">The timeout.</param>
        /// <returns>
        /// The value returned by the query.
        /// </returns>
        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        public static object ExecuteScalar(
            string providerInvariantName,
            string connectionString,
            string commandText,
            int timeout)
        {
            if (providerInvariantName == null)
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (connectionString == null)
            {
                throw new ArgumentNullException("connectionString");
            }

            if (commandText == null)
            {
                throw new ArgumentNullException("commandText");
            }

            var commandBatches = BatchParser.ParseBatches(commandText, "GO");
            // Stays null until some execution yields a non-null value.
            object result = null;
            foreach (var commandBatch in commandBatches)
            {
                for (int count = 0; count < commandBatch.RepetitionCount; count++)
                {
                    object output = ExecuteCommand(
                        providerInvariantName,
                        connectionString,
                        commandBatch.BatchSql,
                        timeout,
                        command => command.ExecuteScalar());

                    // Only the first non-null value is kept, but every later batch and repetition
                    // still runs. For example, outputs null, 5, 7 give 5. DBNull.Value is not
                    // null, so a first execution that returns DBNull becomes the result.
                    if (output != null && result == null)
                    {
                        result = output;
                    }
                }
            }

            // Null when every execution returned null, including when there were no batches or the
            // provider created no connection or command.
            return result;
        }

        /// <summary>
        /// Loads the columns.
        /// </summary>
        /// <param name="providerInvariantName">Name of the provider invariant.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="commandText">The command text.</param>
        /// <param name="timeout">The timeout.</param>
        /// <returns>
        /// The columns in the result.
        /// </returns>
        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        public static IList<GridColumn> LoadColumns(
            string providerInvariantName,
            string connectionString,
            string commandText,
            int timeout)
        {
            if (providerInvariantName == null)
            {
                throw new ArgumentNullException("providerInvariantName");
            }

            if (connectionString == null)
            {
                throw new ArgumentNullException("connectionString");
            }

            if (commandText == null)
            {
                throw new ArgumentNullException("commandText");
            }

            // Unlike the other public methods, the text is not split on "GO" and runs as a single
            // command.
            return ExecuteCommand(
                providerInvariantName,
                connectionString,
                commandText,
                timeout,
                reader =>
                    {
                        // Create list of columns based on the reader.
                        var result = new List<GridColumn>();

                        // Holds the column index and the set of runtime value types seen for each
                        // column whose declared field type is object; entries are added in
                        // ascending column order.
                        var objectTypeChecks = new List<Tuple<int, HashSet<Type>>>();
                        for (int count = 0, max = reader.FieldCount; count < max; count++)
                        {
                            Type type;
                            try
                            {
                                // If resolving the field type throws FileNotFoundException, the
                                // column is described as byte[] instead of failing the whole load.
                                type = reader.GetFieldType(count);
                            }
                            catch (FileNotFoundException)
                            {
                                type = typeof(byte[]);
                            }

                            if (type == typeof(object))
                            {
                                objectTypeChecks.Add(
                                    new Tuple<int, HashSet<Type>>(count, new HashSet<Type>()));
                            }

                            // Each column is added at the position equal to its ordinal, which the
                            // later result[index] lookups and replacements depend on.
                            result.Add(new GridColumn(count, reader.GetName(count), type.FullName));
                        }

                        // This code checks for columns that return objects and
                        // detects the proper type. This requires reading any
                        // returned records and checking the values.
                        if (objectTypeChecks.Any())
                        {
                            // Rows are read only when some column is declared as object, and all
                            // remaining rows are consumed. Because the checks run in ascending
                            // column order, the reads follow the forward-only column order that
                            // CommandBehavior.SequentialAccess requires.
                            while (reader.Read())
                            {
                                foreach (var check in objectTypeChecks)
                                {
                                    object value = reader.GetValue(check.Item1);
                                    // Null and DBNull values give no type information, so a column
                                    // holding only nulls records no types and keeps its object
                                    // type.
                                    if (value != null && value != DBNull.Value)
                                    {
                                        check.Item2.Add(value.GetType());
                                    }
                                }
                            }

                            foreach (var check in objectTypeChecks)
                            {
                                int index = check.Item1;
                                var encounteredTypes = check.Item2;
                                var existingColumn = result[index];

                                // A single observed type replaces object; for example, a column
                                // whose non-null values are all Int32 is described as
                                // System.Int32.
                                if (encounteredTypes.Count == 1)
                                {
                                    result[index] = new GridColumn(
                                        index,
                                        existingColumn.ColumnName,
                                        encounteredTypes.First().FullName);
                                }
                                else if (encounteredTypes.Count > 1)
                                {
                                    // Start with the first type as the comparison type
                                    // and find the most basic type that would potentially
                                    // be generated by the returned value.
                                    var typeArray = encounteredTypes.ToList();
                                    // The observed types are folded pairwise through
                                    // TypeCompatibilityMap, starting from the first. The pairing
                                    // order follows the HashSet enumeration, which is not tied to
                                    // the order in which the rows were read.
                                    Type comparisonType = typeArray[0];
                                    for (int typeIndex = 1; typeIndex < typeArray.Count; typeIndex++)
                                    {
                                        comparisonType = TypeCompatibilityMap.GetComparisonType(
                                            comparisonType, typeArray[typeIndex]);

                                        // A null comparison type means two of the types have no
                                        // common comparison type; the loop stops, and the check
                                        // below leaves the column as object.
                                        if (comparisonType == null)
                                        {
                                            break;
                                        }
                                    }

                                    if (comparisonType != null)
                                    {
                                        result[index] = new GridColumn(
                                            index,
                                            existingColumn.ColumnName,
                                            comparisonType.FullName);
                                    }
                                }
                            }
                        }

                        return result;
                    });
        }

        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        private static TTypeToReturn ExecuteCommand<TTypeToReturn>(
            string providerInvariantName,
            string connectionString,
            string commandText,
            int timeout,
            Func<IDataReader, TTypeToReturn> readerOperation)
        {
            return ExecuteCommand<TTypeToReturn>(
                providerInvariantName,
                connectionString,
                commandText,
                timeout,
                command =>
                    {
                        // With SequentialAccess, columns of each row must be read in ascending
                        // order. The using block disposes the reader before the command and
                        // connection, so the delegate must finish all reading before it returns.
                        using (IDataReader reader = command.ExecuteReader(CommandBehavior.SequentialAccess))
                        {
                            return readerOperation(reader);
                        }
                    });
        }

        [SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        private static TTypeToReturn ExecuteCommand<TTypeToReturn>(
            string providerInvariantName,
            string connectionString,
            string commandText,
            int timeout,
            Func<IDbCommand, TTypeToReturn> commandOperation)
        {
            DbProviderFactory factory;
            try
            {
                // Any failure to resolve the provider name is rethrown as
                // InvalidOperationException, with the original exception kept as the inner
                // exception.
                factory = DbProviderFactories.GetFactory(providerInvariantName);
            }
            catch (Exception factoryException)
            {
                throw new InvalidOperationException(
                    "The specified provider name was not valid.", factoryException);
            }

            // The connection string is checked before a connection object is created, so an
            // invalid string never reaches the provider.
            if (!ConnectionStringValidator.IsValid(connectionString))
            {
                throw new InvalidOperationException(
                    "The specified connection string was not valid.");
            }

            using (DbConnection connection = factory.CreateConnection())
            {
                if (connection == null)
                {
                    // If the factory yields no connection, the default value is returned instead
                    // of throwing. That default is null for ExecuteScalar and LoadColumns, and it
                    // is simply ignored by LoadGrid and ExecuteCommand.
                    return default(TTypeToReturn);
                }

                connection.ConnectionString = connectionString;
                // The connection is opened before the command is created and attached, so the
                // delegate always receives a command on an open connection.
                connection.Open();
                using (DbCommand command = factory.CreateCommand())
                {
                    if (command == null)
                    {
                        return default(TTypeToReturn);
                    }

                    // The caller's timeout is passed unchanged to CommandTimeout, which ADO.NET
                    // measures in seconds.
                    command.CommandTimeout = timeout;
                    command.Connection = connection;
                    command.CommandText = commandText;
                    // The delegate runs while both the command and the connection are open, and
                    // both are disposed once it returns, so its result must not need either of
                    // them afterwards.
                    return commandOperation(command);
                }
            }
        }
    }
}
