namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System.Collections.Generic;
    using System.Data;

    /// <summary>
    /// Holds the comparers in key order; the first column that differs decides the result, so list
    /// order sets sort priority.
    /// </summary>
    internal class ColumnComparerGroup : List<ColumnComparer>
    {
        /// <summary>
        /// The comparison function. Compares the columns defined
        /// in this comparison column collection with the two dataRows. 
        /// This function is used to compare both the non-transform and the transform fields
        /// </summary>
        /// <param name="sourceRow">The left operand of the comparison</param>
        /// <param name="targetRow">The right operand of the comparison</param>
        /// <returns>
        /// A value which is:
        /// DataDifferenceType.SourceIsGreater if the lhs is greater than rhs.
        /// DataDifferenceType.None if the two values are equal
        /// DataDifferenceType.TargetIsGreater if the lhs is smaller than rhs.
        /// </returns>
        public DataDifferenceType Compare(DataRow sourceRow, DataRow targetRow)
        {
            // An empty group never finds a difference and always reports None.
            foreach (var columnComparer in this)
            {
                var comparisonResult = columnComparer.Compare(sourceRow, targetRow);
                // Only the sign of the column result matters, so comparers may return any
                // magnitude, such as a length difference.
                if (comparisonResult < 0)
                {
                    return DataDifferenceType.TargetIsGreater;
                }
                
                if (comparisonResult > 0)
                {
                    return DataDifferenceType.SourceIsGreater;
                }
            }

            return DataDifferenceType.None;
        }
    }
}
