/*
 * Produces one statement string merging a temp table into a destination, with inserts and updates
 * each switchable.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders
{
    public interface IFactTableMergeStatementBuilder
    {
        string BuildStatement(string destinationTable, string tempTable, List<FactTableMapping> mappings, ITableDefintion tableDefinition, bool executeInserts, bool executeUpdates);
    }
}
