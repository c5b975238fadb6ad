using System;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Key comparer that hands the rows to a delegate.
    /// </summary>
    public class DelegateKeyComparer : IKeyComparer
    {
        private readonly Func<IGridRow, IGridRow, int> _compare;

        public DelegateKeyComparer(Func<IGridRow, IGridRow, int> compare)
        {
            if (compare == null)
            {
                throw new ArgumentNullException("compare");
            }

            _compare = compare;
        }

        public int Compare(IGridRow leftRow, IGridRow rightRow)
        {
            return _compare(leftRow, rightRow);
        }
    }
}
