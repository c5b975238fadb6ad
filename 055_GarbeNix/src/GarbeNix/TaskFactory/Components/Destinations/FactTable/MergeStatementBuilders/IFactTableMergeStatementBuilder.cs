using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders
{
    /// <summary>
    /// Interface for fact table merge statement builders
    /// </summary>
    public interface IFactTableMergeStatementBuilder
    {
        /// <summary>
        /// Build a merge statement
        /// </summary>
        /// <param name="destinationTable"></param>
        /// <param name="tempTable"></param>
        /// <param name="mappings"></param>
        /// <param name="tableDefinition"></param>
        /// <param name="executeInserts"></param>
        /// <param name="executeUpdates"></param>
        /// <returns></returns>
        string BuildStatement(string destinationTable, string tempTable, List<FactTableMapping> mappings,
            ITableDefintion tableDefinition, bool executeInserts, bool executeUpdates);
    }
}
