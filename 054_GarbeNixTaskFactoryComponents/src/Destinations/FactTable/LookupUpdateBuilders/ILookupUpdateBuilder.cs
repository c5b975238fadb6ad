/*
 * Produces statement strings for a dimension lookup on a temp table: one validating nulls, one
 * updating lookup values.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders
{
    public interface ILookupUpdateBuilder
    {
        string GetNullValidationStatement(string tempTableName, DimensionLookup lookup, List<ColumnMapping> mappings);

        string GetLookupUpdateStatement(string tempTableName, DimensionLookup lookup, List<ColumnMapping> mappings);
    }
}
