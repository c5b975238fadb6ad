using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Compares the mapped columns of a left and a right row, or two cell values of those columns.
    /// </summary>
    public interface IValueComparer
    {
        ValueComparisonResult Compare(IGridRow leftRow, IGridRow rightRow);

        ValueComparisonResult Compare(object leftValue, object rightValue);
    }
}
