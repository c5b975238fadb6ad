using System.Data;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Filtering;
using GarbeNix.LegiTest.Core.Helper;

namespace App.Validation
{
    /// <summary>
    /// An <see cref="IDataReader"/> extensions class.
    /// </summary>
    internal static class DataReaderGridExtensions
    {
        ///<summary>
        ///Creates an <see cref="IGrid"/> for the <see cref="IDataReader"/>, optionally (if relevant) having the stream of rows whittled by <paramref name="filterExpr"/> and <paramref name="columnSelectExpr"/>.
        ///</summary>
        ///<remarks>
        ///<paramref name="columnSelectExpr"/> is a comma separated string of names of the columns to exclude, matched as whole names, ignoring case.
        /// </remarks>
        ///<param name="reader">The reader.</param>
        ///<param name="filterExpr">An optional filtering expression.</param>
        ///<param name="columnSelectExpr">The column select expr, or <see langword="null"/> if all columns are included.</param>
        ///<param name="typeComparers">if set to <c>true</c> [type comparers].</param>
        ///<returns>An <see cref="IGrid"/>.</returns>
        public static IGrid CreateGrid(this IDataReader reader, string filterExpr, string columnSelectExpr, bool typeComparers)
        {
            if (string.IsNullOrEmpty(filterExpr))
            {
                if (string.IsNullOrEmpty(columnSelectExpr))
                {
                    // Nothing to filter or exclude, so the grid reads the caller's reader
                    // directly.
                    return new Grid(reader, typeComparers);
                }
                // The using disposes the wrapper, and through it the caller's reader, once the
                // grid is built; the grid must read every row in its constructor.
                using (ColumnSelectionReader cr = new ColumnSelectionReader(reader, columnSelectExpr))
                {
                    return new Grid(cr, typeComparers);
                }
            }
            if (string.IsNullOrEmpty(columnSelectExpr))
            {
                // The filter result is disposed here; what that does to the reader it wraps
                // depends on the filter.
                using (IDataReader rr = FilterFactory.Create(filterExpr).Apply(reader))
                {
                    return new Grid(rr, typeComparers);
                }
            }
            // Columns are excluded first, so the filter only sees the remaining columns and cannot
            // refer to excluded ones.
            using (ColumnSelectionReader cr = new ColumnSelectionReader(reader, columnSelectExpr))
            {
                using (IDataReader rr = FilterFactory.Create(filterExpr).Apply(cr))
                {
                    return new Grid(rr, typeComparers);
                }
            }
        }
    }
}
