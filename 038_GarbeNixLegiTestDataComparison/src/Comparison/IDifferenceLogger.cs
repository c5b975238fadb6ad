using System;
using GarbeNix.LegiTest.DataComparison.Aggregation;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Receives the row pairs and aggregate results of a comparison and counts the differences.
    /// </summary>
    public interface IDifferenceLogger : IDisposable
    {
        long LeftOnlyRows { get; }

        long RightOnlyRows { get; }

        long DifferentRows { get; }

        int AggregatesOutOfTolerance { get; }

        string LeftOnlyRowsDescription { get; }

        string RightOnlyRowsDescription { get; }

        string DifferentRowsDescription { get; }

        string DifferentRowsValueDescription { get; }

        void WriteRowPair(GridRowPair rowPair, ValueComparisonResult result);

        void WriteAggregationResult(AggregationPairResult result);

        DifferenceLog StopWritingAndGetLog(int rowLimit);
    }
}
