using System.Collections.Generic;
using System.Data;
using GarbeNix.TaskFactory.Components.ColumnComparers;

namespace InputCaching
{
    /// <summary>
    /// Collection of ColumnComparer objects
    /// </summary>
    internal class ColumnComparerList : List<ColumnComparer>
    {
        /// <summary>
        /// Compares the specified left and right columns.
        /// </summary>
        /// <param name="sourceRow">The left side data set.</param>
        /// <param name="targetRow">The right side recordset.</param>
        /// <returns>DataDifferenceType</returns>
        public DataDifferenceType CompareRows(DataRow sourceRow, DataRow targetRow)
        {
            // Columns are compared in list order, and the first column that differs decides the
            // result. An empty list always returns None.
            using (IEnumerator<ColumnComparer> enumerator = base.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    int result = enumerator.Current.Compare(sourceRow, targetRow);
                    // A negative result, which includes a null target against a non-null source,
                    // is reported as TargetIsGreater.
                    if (result < 0)
                        return DataDifferenceType.TargetIsGreater;
                    else if (result > 0)
                        return DataDifferenceType.SourceIsGreater;
                }

                return DataDifferenceType.None;
            }
        }
    }
}
