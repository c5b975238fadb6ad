/*
 * Reads the machine's registered ADO.NET provider factories and runs arbitrary queries through any
 * of them. Both loaders call DbProviderFactories.GetFactoryClasses and pick columns by position
 * from the returned table. One builds full AdoNetProviderFactory objects and the other returns
 * only the invariant names. ExecuteQueryIntoDataTable takes such an invariant name and a
 * connection string, opens a connection, runs the query and loads the result into a DataTable. The
 * class holds no state, so its methods can be called in any order.
 */
namespace GarbeNix.Common.Sql
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Linq;
    using BatchRunner;
    using Models;

    public static class AdoNetHelper
    {
        /// <summary>
        /// Builds one AdoNetProviderFactory per registered provider row. The chained projections
        /// read column 0 as the name, 1 as the description, 2 as the invariant name and 3 as the
        /// assembly-qualified type name, turning DBNull into null. Rows with a blank name,
        /// invariant name or assembly-qualified name are dropped, while a missing description is
        /// passed on as null.
        /// </summary>
        public static IEnumerable<AdoNetProviderFactory> LoadLocalMachineProviderFactories()
        {
            var providerFactoryCollection = new List<AdoNetProviderFactory>();
                
            var table = DbProviderFactories.GetFactoryClasses();

            // The projected rows are copied into a list here, so enumerating the returned sequence
            // again does not call GetFactoryClasses a second time.
            providerFactoryCollection.AddRange
            (
                table.Rows
                    .Cast<DataRow>()
                    .Select(dbProviderFactoryRow => new
                    {
                        dbProviderFactoryRow,
                        name = !dbProviderFactoryRow.IsNull(0) && dbProviderFactoryRow[0] != null
                            ? dbProviderFactoryRow[0].ToString()
                            : null
                    })
                    .Select(row => new
                    {
                        row,
                        description = !row.dbProviderFactoryRow.IsNull(1) && row.dbProviderFactoryRow[1] != null
                            ? row.dbProviderFactoryRow[1].ToString()
                            : null
                    })
                    .Select(described => new
                    {
                        described,
                        invariantName = !described.row.dbProviderFactoryRow.IsNull(2) && described.row.dbProviderFactoryRow[2] != null
                            ? described.row.dbProviderFactoryRow[2].ToString()
                            : null
                    })
                    .Select(invariant => new
                    {
                        invariant,
                        assemblyQualifiedName = !invariant.described.row.dbProviderFactoryRow.IsNull(3) && invariant.described.row.dbProviderFactoryRow[2] != null 
                            ? invariant.described.row.dbProviderFactoryRow[3].ToString()
                            : null
                    })
                    .Where(fullProviderRow =>
                        !string.IsNullOrWhiteSpace(fullProviderRow.invariant.described.row.name)
                            && !string.IsNullOrWhiteSpace(fullProviderRow.invariant.invariantName)
                            && !string.IsNullOrWhiteSpace(fullProviderRow.assemblyQualifiedName)
                    )
                    .Select(providerRow => new AdoNetProviderFactory(
                            providerRow.invariant.described.row.name,
                            providerRow.invariant.described.description,
                            providerRow.invariant.invariantName,
                            providerRow.assemblyQualifiedName)
                    )
            );

            return providerFactoryCollection.AsEnumerable();
        }

        /// <summary>
        /// Returns just the invariant names from column 2 of the factory table, such as
        /// "System.Data.SqlClient", skipping null, empty or whitespace entries. A table with no
        /// rows yields an empty sequence rather than null.
        /// </summary>
        public static IEnumerable<string> LoadLocalMachineProviderInvariantNames()
        {
            var table = DbProviderFactories.GetFactoryClasses();

            return 
            (
                table.Rows == null || table.Rows.Count < 1

                    ?   Enumerable.Empty<string>() 

                    :   table.Rows
                            .Cast<DataRow>()
                            .Select(dbProviderFactoryRow => new
                                    {
                                        dbProviderFactoryRow,
                                        invariantName = !dbProviderFactoryRow.IsNull(2) && dbProviderFactoryRow[2] != null
                                            ? dbProviderFactoryRow[2].ToString()
                                            : null
                                    }
                            )
                            .Where(providerRow => !string.IsNullOrWhiteSpace(providerRow.invariantName))
                            .Select(providerRow => providerRow.invariantName)
                            .ToList()
            )
            .AsEnumerable();
        }

        /// <summary>
        /// Runs query as plain text or, when isQueryStoredProcedure is true, as the name of a
        /// stored procedure, and returns the first table of the results. The connection, command
        /// and reader are disposed when the method returns, whether it succeeds or throws. An
        /// invariant name that is not registered makes GetFactory throw before any connection
        /// exists.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", 
            Justification = "Intended for generic query execution")]
        public static DataTable ExecuteQueryIntoDataTable(string providerInvariantName,
            string connectionString, string query, bool isQueryStoredProcedure)
        {
            if (string.IsNullOrWhiteSpace(providerInvariantName))
            {
                throw new ArgumentException(GridResources.The_provider_invariant_name_must_be_specified__e_g__System_Data_SqlClient, "providerInvariantName");
            }
            // The value "SSIS" is treated as an alias and run through the System.Data.OleDb
            // provider.
            if (providerInvariantName == "SSIS")
            {
                providerInvariantName = "System.Data.OleDb";
            }

            var factory = DbProviderFactories.GetFactory(providerInvariantName);

            using (var connection = factory.CreateConnection())
            {
                // A provider factory can return null from CreateConnection, so that case is
                // reported as an InvalidOperationException naming the provider, rather than
                // failing later on a null reference.
                if (connection == null)
                {
                    throw new InvalidOperationException(
                        string.Format(CultureInfo.CurrentCulture, GridResources.CantCreatedUsingTheLoadedProvider, providerInvariantName));
                }

                connection.ConnectionString = connectionString;

                using (var command = factory.CreateCommand())
                {
                    // CreateCommand can likewise return null, and it gets the same kind of error
                    // message that names the provider.
                    if (command == null)
                    {
                        throw new InvalidOperationException(
                            string.Format(CultureInfo.CurrentCulture, GridResources.CantCreateCommandFromLoadedProvider, providerInvariantName));
                    }

                    // The command must be bound to this connection, and the connection opened,
                    // before ExecuteReader, which would otherwise throw because the connection is
                    // closed.
                    command.Connection = connection;
                    command.CommandType = isQueryStoredProcedure ? CommandType.StoredProcedure : CommandType.Text;
                    command.CommandText = query;

                    command.Connection.Open();

                    using (var reader = command.ExecuteReader())
                    {
                        using (var dataSet = new DataSet("DatasetResults"))
                        {
                            // Setting Locale to the current culture makes the DataSet's string
                            // comparisons and sorting follow the user's culture.
                            dataSet.Locale = CultureInfo.CurrentCulture;
                            // Load reads the reader into a table named "Results". OverwriteChanges
                            // stores the loaded values as both current and original, so the rows
                            // are marked unchanged.
                            dataSet.Load(reader, LoadOption.OverwriteChanges, "Results");
                            // Only the first table is returned, and null is returned when the load
                            // produced no table.
                            return dataSet.Tables.Count < 1 ? null : dataSet.Tables[0];
                        }
                    }
                }
            }
        }
    }
}
