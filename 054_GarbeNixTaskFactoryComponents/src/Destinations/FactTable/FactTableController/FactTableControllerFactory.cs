using System.Collections.Generic;
using System.Data.Common;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    /// <summary>
    /// Picks the controller implementation from the server edition, so callers do not need to know
    /// which platform they are loading into.
    /// </summary>
    public static class FactTableControllerFactory
    {
		/// <summary>
		/// The edition number that SqlEditionChecker returns for Azure; only this value selects the
		/// Azure controller.
		/// </summary>
		private const int AzureEdition = 5;

		public static FactTableControllerBase GetFactTableController(DbConnection connection
										   , string factTableName
										   , List<ColumnMapping> columnMappings
										   , List<DimensionLookup> lookups
										   , List<InputColumnInfo> lookupColumns
										   , List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings
										   , Dictionary<string, string> variables)
		{

			// Determine what the correct Controller should be based on Edition Number

			// If it is Azure - Use the Azure Controller
			if (SqlEditionChecker.GetSqlEdition(connection) == AzureEdition)
				return new AzureFactTableController(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables);
			
			
			// If it is anything else - Use the SqlServerController
			return new SqlServerFactTableController(connection, factTableName, columnMappings, lookups, lookupColumns, sqlBulkCopyMappings, variables);

		}
    }
}
