/*
 * Supplies the SQL Server versions of the four builders that FactTableControllerBase needs, and
 * passes every constructor argument unchanged to the base class, which validates them.
 */
using System.Collections.Generic;
using System.Data;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Extensions;

// ReSharper disable CheckNamespace
namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
// ReSharper restore CheckNamespace
{
    /// <summary>
    /// Each factory method returns a new object per call, and Initialize calls each one once, so a
    /// controller works with a single set of SQL Server builders.
    /// </summary>
    class SqlServerFactTableController : FactTableControllerBase
    {
		public SqlServerFactTableController(IDbConnection connection
									   , string factTableName
									   , List<ColumnMapping> columnMappings
									   , List<DimensionLookup> lookups
									   , List<InputColumnInfo> lookupColumns
										, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings
										, Dictionary<string, string> variables) : base(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables)
		{}

		protected override TempTableBuilderFactory.TempTableBuilderEnum GetBuilderType()
		{
			return TempTableBuilderFactory.TempTableBuilderEnum.SqlServer;
		}

		protected override IFactTableMergeStatementBuilder GetMergeStatementBuilder(IDbConnection connection)
		{
			return new SqlServerMergeStatementBuilder(connection);
		}

		protected override ITableDefintion GetTableDefintion()
		{
			return new SqlServerTableDefintion();
		}

		/// <summary>
		/// The variables dictionary goes to the lookup builder as given, and the base constructor
		/// has already rejected a null one.
		/// </summary>
		protected override ILookupUpdateBuilder GetLookupUpdateBuilder(Dictionary<string, string> variables)
		{
			return new SqlServerLookupUpdateBuilder(variables);
		}
    }
}
