using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// A grid row with its 1-based row number.
    /// </summary>
    public class NumberedGridRow
    {
        public NumberedGridRow(int rowNumber, IGridRow row)
        {
            RowNumber = rowNumber;
            Row = row;
        }

        public int RowNumber { get; private set; }

        public IGridRow Row { get; private set; }
    }
}
