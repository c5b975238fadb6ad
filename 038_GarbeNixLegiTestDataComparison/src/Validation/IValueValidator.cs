/*
 * Defines a validator that yields a ValueComparisonResult from either a whole grid row or a single
 * value, and exposes a column index.
 */
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    public interface IValueValidator
    {
        ValueComparisonResult Validate(IGridRow row);
        ValueComparisonResult Validate(object value);

        int ColumnIndex { get; }
    }
}
