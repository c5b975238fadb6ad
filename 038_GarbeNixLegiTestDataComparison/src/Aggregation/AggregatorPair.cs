using System;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// Aggregates a left and a right column and compares the two aggregates.
    /// </summary>
    internal class AggregatorPair : IAggregatorPair
    {
        private readonly AggregationType _aggregationType;
        private readonly int _leftColumnIndex;
        private readonly int _rightColumnIndex;
        private readonly Func<object, object, ValueComparisonResult> _compare;
        private readonly IAggregator _left;
        private readonly IAggregator _right;

        public AggregatorPair(AggregationType aggregationType, int leftColumnIndex, int rightColumnIndex, Func<object, object, ValueComparisonResult> compare)
        {
            _aggregationType = aggregationType;
            _leftColumnIndex = leftColumnIndex;
            _rightColumnIndex = rightColumnIndex;
            _compare = compare;
            _left = AggregatorFactory.Create(aggregationType);
            _right = AggregatorFactory.Create(aggregationType);
        }

        public void Accumulate(IGridRow leftRow, IGridRow rightRow)
        {
            if (leftRow != null)
            {
                _left.Add(leftRow[_leftColumnIndex]);
            }

            if (rightRow != null)
            {
                _right.Add(rightRow[_rightColumnIndex]);
            }
        }

        public AggregationPairResult Compare()
        {
            var leftValue = _left.Result;
            var rightValue = _right.Result;
            return new AggregationPairResult(_leftColumnIndex, _rightColumnIndex, _aggregationType, leftValue, rightValue, _compare(leftValue, rightValue));
        }
    }
}
