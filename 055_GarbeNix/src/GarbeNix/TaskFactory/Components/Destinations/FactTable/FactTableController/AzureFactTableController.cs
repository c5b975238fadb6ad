/*
 * Supplies the Azure SQL specifics that the base fact-table controller obtains through its
 * overrides: the Azure temp-table builder kind, plus SQL Server builders for merge statements,
 * table definitions and lookup updates, the last one bound to the variable dictionary passed in.
 * It also drops the fact table's staging table when cleanup is requested through
 * IDoesCleanupTempTable.
 */
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    /// <summary>
    /// Provides all of the logic required for insert, update, and Kimball SCD2 updates in Azure SQL.
    /// </summary>
    public class AzureFactTableController : FactTableControllerBase, IDoesCleanupTempTable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AzureFactTableController" /> class.
        /// </summary>
        public AzureFactTableController(IDbConnection connection, string factTableName,
                                        List<ColumnMapping> columnMappings,
                                        List<DimensionLookup> lookups, List<InputColumnInfo> lookupColumns,
										List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings,
            										Dictionary<string,string> variables)
            : base(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables)
        {
        }

		protected override TempTableBuilderFactory.TempTableBuilderEnum GetBuilderType()
		{
			return TempTableBuilderFactory.TempTableBuilderEnum.Azure;
		}

		protected override IFactTableMergeStatementBuilder GetMergeStatementBuilder(IDbConnection connection)
    {
			return new SqlServerMergeStatementBuilder(connection);
		}

		protected override ITableDefintion GetTableDefintion()
		{
			return new SqlServerTableDefintion();
		}

		protected override ILookupUpdateBuilder GetLookupUpdateBuilder(Dictionary<string, string> variables)
		{
			return new SqlServerLookupUpdateBuilder(variables);
		}

		public void CleanupTempTable()
		{
			// The OBJECT_ID check against user tables ('U') turns the drop into a no-op when the
			// staging table does not exist, so cleanup can run more than once without failing. The
			// name is derived from FactTableName through TempTableBuilder, so it matches the name
			// that builder gives the staging table.
			var cleanupSql = string.Format(CultureInfo.InvariantCulture,
							"if OBJECT_ID('{0}', 'U') is not null drop table {0}",
							TempTableBuilder.GetTempTableName(FactTableName));

			// Reports the exact SQL as an information event before it runs.
			FireInformation(0, string.Empty, cleanupSql);

			var command = DbFunctions.GetCommand(Connection, cleanupSql, CommandTimeout, CommandType.Text);
			// Runs on the shared Connection with the configured CommandTimeout; a database error
			// is not caught here and reaches the caller.
			command.ExecuteNonQuery();
		}
    }
}
