using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Orders a left and a right row by one key column: below zero when the left key is smaller,
    /// zero when equal, above zero when the left key is greater.
    /// </summary>
    public interface IKeyComparer
    {
        int Compare(IGridRow leftRow, IGridRow rightRow);
    }
}
