/*
 * Supplies the Azure variant of the fact-table controller. Each override returns the temp-table
 * builder kind and the merge, table-definition and lookup-update builders that the base class
 * should use, all of them the SQL Server implementations from the other files. CleanupTempTable
 * drops this fact table's temp table through the shared connection and command timeout. It first
 * reports the drop statement as an information message and then executes it.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Threading.Tasks;
using GarbeNix.Common;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    public class AzureFactTableController : FactTableControllerBase, IDoesCleanupTempTable
    {
        /// <summary>
        /// All arguments go straight to the base class; the variables dictionary later reaches
        /// SqlServerLookupUpdateBuilder through GetLookupUpdateBuilder.
        /// </summary>
        public AzureFactTableController(IDbConnection connection, string factTableName, List<ColumnMapping> columnMappings, List<DimensionLookup> lookups, List<InputColumnInfo> lookupColumns, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings, Dictionary<string, string> variables)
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
            // The OBJECT_ID(name, 'U') guard makes the drop a no-op when no user table of that
            // name exists, so calling cleanup twice does not fail. For a temp name T the text
            // becomes "if OBJECT_ID('T', 'U') is not null drop table T".
            var dropStatement = string.Format("if OBJECT_ID('{0}', 'U') is not null drop table {0}", TempTableBuilder.GetTempTableName(FactTableName));
            // The statement text is reported before execution, so it still appears in the log if
            // ExecuteNonQuery throws.
            FireInformation(0, string.Empty, dropStatement);
            DbFunctions.GetCommand(Connection, dropStatement, CommandTimeout, CommandType.Text)
                .ExecuteNonQuery();
        }
    }
}
