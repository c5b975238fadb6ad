using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Helper
{
    /// <summary>
    /// Finds a mapped column in a grid's columns: by its stored name where the grid holds a column of
    /// that name (the grid's column order may have changed since the mapping was made), else by its
    /// stored index.
    /// </summary>
    public static class ColumnMappingRefiner
    {
        public static int RefineColumnChoice(GridSortKey key, IList<ITypeHandler> typeHandlers)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            return RefineColumnChoice(key.ColumnIndex, key.ColumnName, typeHandlers);
        }

        public static int RefineColumnChoice(int columnIndex, string columnName, IList<ITypeHandler> typeHandlers)
        {
            if (typeHandlers == null)
            {
                throw new ArgumentNullException("typeHandlers");
            }

            if (string.IsNullOrWhiteSpace(columnName))
            {
                return columnIndex;
            }

            if (columnIndex >= 0 && columnIndex < typeHandlers.Count &&
                string.Equals(typeHandlers[columnIndex].ColumnName, columnName, StringComparison.OrdinalIgnoreCase))
            {
                return columnIndex;
            }

            return typeHandlers.Select((handler, i) => new { handler, i })
                .Where(x => string.Equals(x.handler.ColumnName, columnName, StringComparison.OrdinalIgnoreCase))
                .Select(x => x.i)
                .DefaultIfEmpty(columnIndex)
                .First();
        }
    }
}
