using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders
{
    /// <summary>
    /// Implement this interface to create new visitor classes that build sql scripts to update the fact table with lookup keys 
    /// </summary>
    public interface ILookupUpdateBuilder
    {
        /// <summary>
        /// Create the sql update statement to check for null values in the TF_Lookup columns
        /// </summary>
        /// <param name="tempTableName"></param>
        /// <param name="lookup"></param>
        /// <param name="mappings"></param>
        /// <returns></returns>
        string GetNullValidationStatement(string tempTableName, DimensionLookup lookup,
            List<ColumnMapping> mappings);

        /// <summary>
        /// Implement this method to build the sql statement to update a temp table's Table Lookup columns with lookup table keys
        /// </summary>
        /// <param name="tempTableName"></param>
        /// <param name="lookup"></param>
        /// <param name="mappings"></param>
        /// <returns></returns>
        string GetLookupUpdateStatement(string tempTableName, DimensionLookup lookup, List<ColumnMapping> mappings);
    }
}
