using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// Accumulates one column on each side and compares the two aggregates at the end.
    /// </summary>
    public interface IAggregatorPair
    {
        /// <summary>
        /// Adds the rows' values; a null row (one-sided row) adds nothing to its side.
        /// </summary>
        void Accumulate(IGridRow leftRow, IGridRow rightRow);

        AggregationPairResult Compare();
    }
}
