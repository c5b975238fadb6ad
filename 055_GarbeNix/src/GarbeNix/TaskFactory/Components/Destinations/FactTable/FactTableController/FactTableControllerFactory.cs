using System.Collections.Generic;
using System.Data.Common;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    public static class FactTableControllerFactory
    {
        /// <summary>
        /// This is the edition number that SqlEditionChecker returns for a cloud database; every
        /// other value is sent to the on-premises controller.
        /// </summary>
        const int SqlEditionAzure = 5;
        /// <summary>
        /// The controller type is chosen once, from the live connection, so the connection must be
        /// open enough for the edition query to run.
        /// </summary>
        public static FactTableControllerBase GetFactTableController(DbConnection connection, string factTableName, List<ColumnMapping> columnMappings, List<DimensionLookup> lookups, List<InputColumnInfo> lookupColumns, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings, Dictionary<string, string> variables)
        {
            if (SqlEditionChecker.GetSqlEdition(connection) == SqlEditionAzure)
            {
                return new AzureFactTableController(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables);
            }
            // Any edition other than the cloud value falls through to this controller, including
            // editions that are not recognised.
            return new InputCaching.SqlServerFactTableController(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables);
        }
    }
}

namespace InputCaching
{
    using System.Collections.Generic;
    using System.Data;
    using GarbeNix.TaskFactory;
    using GarbeNix.TaskFactory.Components;
    using GarbeNix.TaskFactory.Components.Destinations.FactTable;
    using FactTableController = GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController.FactTableControllerBase;
    using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
    using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
    using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;

    /// <summary>
    /// Controller used to execute the upsert logic when the destination is SQL Server
    /// </summary>
    internal class SqlServerFactTableController : FactTableController
    { 
        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerFactTableController"/> class.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <param name="factTableName">Name of the fact table.</param>
        /// <param name="columnMappings">The column mappings.</param>
        /// <param name="lookups">The lookups.</param>
        /// <param name="lookupColumns">The lookup columns.</param>
        /// <param name="sqlBulkCopyMappings">The SQL bulk copy mappings.</param>
        /// <param name="destinationVariables">The destination variables.</param>
        public SqlServerFactTableController(IDbConnection connection, string factTableName, List<ColumnMapping> columnMappings, List<DimensionLookup> lookups,
            List<InputColumnInfo> lookupColumns, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings,
            Dictionary<string, string> destinationVariables)
            : base(connection, factTableName, columnMappings, lookups, lookupColumns,sqlBulkCopyMappings, destinationVariables)
        {
        }

        /// <summary>
        /// Gets the type of the builder.
        /// </summary>
        /// <returns></returns>
        protected override TempTableBuilderFactory.TempTableBuilderEnum GetBuilderType()
        {
            // This selects the on-premises temp table builder, which fixes how the temp table name
            // and the create statement are produced.
            return TempTableBuilderFactory.TempTableBuilderEnum.SqlServer;
        }

        /// <summary>
        /// Gets the merge statement for the column mappings.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <returns></returns>
        protected override IFactTableMergeStatementBuilder GetMergeStatementBuilder(IDbConnection connection)
        {
            return new SqlServerMergeStatementBuilder(connection);
        }

        /// <summary>
        /// Gets the table definition.
        /// </summary>
        /// <returns></returns>
        protected override ITableDefintion GetTableDefintion()
        {
            return new SqlServerTableDefintion();
        }

        /// <summary>
        /// Gets the lookup update builder.
        /// </summary>
        /// <param name="variables">The variables.</param>
        /// <returns></returns>
        protected override ILookupUpdateBuilder GetLookupUpdateBuilder(Dictionary<string, string> variables)
        {
            return new SqlServerLookupUpdateBuilder(variables);
        }
    }
}
