/*
 * Holds the expected and actual augmented grids of one comparison, along with the difference
 * counts and aggregation results that comparison produced, and owns both grids: disposing the pair
 * disposes them. The constructor rejects null grids or results and snapshots the results into a
 * list, so later changes to the caller's sequence do not show through. Disposal follows the
 * standard pattern: only the public Dispose releases the grids, and a flag makes further calls do
 * nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.RowStoreGrid.UI;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    ///     Basic model class holding the left and right grid tile for a comparison.
    /// </summary>
    public class AugmentedGridPair : IAugmentedGridPair, IDisposable
    {
        #region fields

        private readonly IAugmentedGrid _expectedGrid;
        private readonly IAugmentedGrid _actualGrid;
        private readonly IEnumerable<AggregationPairResult> _aggregationPairResults;

        #endregion

        public AugmentedGridPair(IAugmentedGrid expectedGrid, IAugmentedGrid actualGrid, long expectedOnlyRows, long actualOnlyRows, long differentRows, int aggregatesOutOfTolerance, IEnumerable<AggregationPairResult> aggregationPairResults)
        {
            if (expectedGrid == null) throw new ArgumentNullException("expectedGrid");
            if (actualGrid == null) throw new ArgumentNullException("actualGrid");
            if (aggregationPairResults == null) throw new ArgumentNullException("aggregationPairResults");
            _expectedGrid = expectedGrid;
            _actualGrid = actualGrid;
            ExpectedOnlyRows = expectedOnlyRows;
            ActualOnlyRows = actualOnlyRows;
            DifferentRows = differentRows;
            AggregatesOutOfTolerance = aggregatesOutOfTolerance;
            // ToList enumerates the sequence once here, so a deferred query is evaluated now
            // rather than on each read of AggregationPairResults.
            _aggregationPairResults = aggregationPairResults.ToList(); // create copy
        }

        #region dis-/finalization

        ~AugmentedGridPair()
        {
            // Runs only when Dispose was never called; passing false skips the grids, since other
            // finalizable objects may already be gone at this point.
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // The grids are already released, so the finalizer need not run.
            GC.SuppressFinalize(this);
        }

        #endregion


        #region fields

        /// <summary>
        /// Set on the first Dispose call so the grids are disposed only once, however often Dispose
        /// is called.
        /// </summary>
        private bool _disposed;

        #endregion

        #region Properties

        public IAugmentedGrid ExpectedGrid
        {
            get { return _expectedGrid; }
        }
        public IAugmentedGrid ActualGrid
        {
            get { return _actualGrid; }
        }
        public long ExpectedOnlyRows { get; }
        public long ActualOnlyRows { get; }
        public long DifferentRows { get; }
        public int AggregatesOutOfTolerance { get; }

        public IEnumerable<AggregationPairResult> AggregationPairResults
        {
            get { return _aggregationPairResults; }
        }

        #endregion

        #region IDisposable

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                // True only when called from the public Dispose.
                if (disposing)
                {
                    // free managed resources
                    ActualGrid?.Dispose();
                    ExpectedGrid?.Dispose();
                }
                _disposed = true;
            }
        }
        #endregion
    }
}
