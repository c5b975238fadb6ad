/*
 * Compares two grids row by row and records the differences in a DifferenceLogger, which is
 * returned to the caller. The constructor turns the manifest's key, comparison and aggregate
 * mappings into comparers and aggregator pairs. Compare first sorts each grid on its key columns
 * if needed, then walks both grids together in a merge. Whichever side has the smaller key is read
 * forward, and each row it passes is logged as one-sided, until the keys line up. Matched rows are
 * compared value by value, every row feeds the aggregators, and the aggregate results are written
 * once both sides are exhausted.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.Common.Sql.RowStoreGrid;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.DataComparison.Aggregation;

#endregion

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    [Localizable(false)]
    public class GridComparer : IDisposable
    {
        /// <summary>
        /// Supplies the logger's configuration in Compare.
        /// </summary>
        readonly ComparisonManifest _comparison;
        /// <summary>
        /// Set once in the constructor and never null. Compare may sort this grid, and Dispose may
        /// dispose it.
        /// </summary>
        readonly IGrid              _leftGrid;
        readonly IGrid              _rightGrid;

        /// <summary>
        /// Key comparers are built in the order of the manifest's key mappings, and CompareKeys
        /// relies on that order: the first comparer that finds a difference decides the result.
        /// </summary>
        readonly IList<IKeyComparer>     _keyComparers = new List<IKeyComparer>();
        readonly IList<IValueComparer>   _valueComparers = new List<IValueComparer>();
        readonly IList<IAggregatorPair>  _aggregatorPairs = new List<IAggregatorPair>();
        /// <summary>
        /// Parallel to the key mappings. Compare uses these to check whether each grid is sorted
        /// and to sort it if not.
        /// </summary>
        readonly List<GridSortKey>       _leftSortKeys;
        readonly List<GridSortKey>       _rightSortKeys;
        /// <summary>
        /// Makes repeated Dispose calls do nothing after the first one.
        /// </summary>
        bool                             _disposed;

        public GridComparer(ComparisonManifest comparison, IGrid leftGrid, IGrid rightGrid)
        {
            if (comparison == null)
            {
                throw new ArgumentNullException("comparison");
            }
            if (leftGrid == null)
            {
                throw new ArgumentNullException("leftGrid");
            }
            if (rightGrid == null)
            {
                throw new ArgumentNullException("rightGrid");
            }

            _comparison = comparison;
            _leftGrid = leftGrid;
            _rightGrid = rightGrid;

            foreach (KeyColumnMapping keyColumnMapping in comparison.KeyColumnMappings)
            {
                _keyComparers.Add(keyColumnMapping.CreateComparer(_leftGrid.TypeHandlers, _rightGrid.TypeHandlers));
            }

            _leftSortKeys = comparison.KeyColumnMappings.Select(columnMapping => columnMapping.LeftKey).ToList();
            _rightSortKeys = comparison.KeyColumnMappings.Select(columnMapping => columnMapping.RightKey).ToList();

            // Mappings whose CreateComparer returns null are filtered out, so those columns play
            // no part in value comparison.
            foreach (IValueComparer valueComparer in
                comparison.ComparisonColumnMappings.Select(
                    columnMapping => columnMapping.CreateComparer(_leftGrid.TypeHandlers, _rightGrid.TypeHandlers)).Where(
                        valueComparer => valueComparer != null))
            {
                _valueComparers.Add(valueComparer);
            }

            foreach (AggregatedComparisonColumnMapping columnMapping in comparison.AggregateComparisonColumnMappings)
            {
                // One aggregator pair per aggregate mapping. Each pair is fed the left and right
                // rows separately.
                _aggregatorPairs.Add(columnMapping.CreateAggregator(_leftGrid.TypeHandlers, _rightGrid.TypeHandlers));
            }
        }

        /// <summary>
        /// When true, Dispose leaves both grids undisposed so the caller can keep using them.
        /// </summary>
        public bool KeepGridObjectsAlive { get; set; }

        /// <summary>
        /// Read in CompareRow: when true, matched rows with equal or within-tolerance values are
        /// logged as well as unequal ones.
        /// </summary>
        public bool IncludeEqualRows { get; set; }

        /// <summary>
        /// This and the other Ignore flags are copied into the logger when Compare starts. Changing
        /// them afterwards does not affect a logger that has already been created.
        /// </summary>
        public bool IgnoreLeftOnlyRows { get; set; }

        public bool IgnoreRightOnlyRows { get; set; }

        public bool IgnoreDifferentRows { get; set; }

        public bool IgnoreAggregates { get; set; }

        /// <summary>
        /// Builds a one-sided pair: the absent side gets a null row and row number 0, while real
        /// rows are numbered from 1.
        /// </summary>
        private static GridRowPair CreateGridRowPair(NumberedGridRow row, AssociatedSource source)
        {
            return source == AssociatedSource.Left ?
                new GridRowPair(row.Row, null, row.RowNumber, 0) :
                new GridRowPair(null, row.Row, 0, row.RowNumber);
        }

        /// <summary>
        /// Precondition: dataReader.Current must hold a row that has not been consumed yet. Logs
        /// that row and every remaining row as NotEqual on one side only, leaving the enumerator
        /// exhausted.
        /// </summary>
        private void FinishTable(IEnumerator<NumberedGridRow> dataReader, AssociatedSource source, IDifferenceLogger logger)
        {
            #region Local Functions

            // The missing side is passed as null so each aggregator accumulates only the side that
            // has data.
            Action<IGridRow> addToAggregates = (row) => _aggregatorPairs.Each(x => x.Accumulate(row, null));

            if (source == AssociatedSource.Right)
            {
                addToAggregates = row => _aggregatorPairs.Each(x => x.Accumulate(null, row));
            }
            
            #endregion

            logger.WriteRowPair(CreateGridRowPair(dataReader.Current, source), ValueComparisonResult.NotEqual);
            addToAggregates(dataReader.Current.Row);

            while (dataReader.MoveNext())
            {
                logger.WriteRowPair(CreateGridRowPair(dataReader.Current, source), ValueComparisonResult.NotEqual);
                addToAggregates(dataReader.Current.Row);
            }
        }

        /// <summary>
        /// Reads until Equal on Key or End of Data is found
        /// </summary>
        /// <returns>true if found, if false then reached end of data</returns>
        private bool ReadUntilEqual(IEnumerator<NumberedGridRow> dataReader, NumberedGridRow rowToEqual,
            AssociatedSource source, IDifferenceLogger logger, out NumberedGridRow rowFound)
        {
            bool hasData = false;
            bool found = false;
            rowFound = null;

            #region Local Functions

            // Both predicates test whether the reader's current key is at least the target key, so
            // the scan stops on a row that may be equal or greater.
            Func<NumberedGridRow, IEnumerator<NumberedGridRow>, bool> isEqual = IsEqualOrGreaterForLeft;
            Action<IGridRow> updateAggregates =
                (row) => _aggregatorPairs.Each(x => x.Accumulate(row, null));

            if (source == AssociatedSource.Right)
            {
                isEqual = IsEqualOrGreaterForRight;
                
                updateAggregates = row =>
                    _aggregatorPairs.Each(x => x.Accumulate(null, row));
            }

            #endregion

            do
            {
                // The current row is known to sort below the target, so it has no partner and is
                // logged as one-sided before the reader advances.
                logger.WriteRowPair(CreateGridRowPair(dataReader.Current, source), ValueComparisonResult.NotEqual);
                updateAggregates(dataReader.Current.Row);

                hasData = dataReader.MoveNext();
                if (hasData && isEqual(rowToEqual, dataReader))
                {
                    rowFound = dataReader.Current;
                    found = true;
                }
                else if (!hasData)
                {
                    found = true;
                }
            } while (!found);

            // When the reader runs out, rowFound stays null and false is returned. The caller
            // stops matching before using that null row.
            return hasData;
        }

        /// <summary>
        /// Checks to see if Current Left >= rowToEqual
        /// </summary>
        private bool IsEqualOrGreaterForLeft(NumberedGridRow rowToEqual, IEnumerator<NumberedGridRow> dataReader)
        {
            // CompareKeys(current, target) returns RightIsGreater only when current < target, so
            // any other result means current ≥ target.
            return CompareKeys(dataReader.Current, rowToEqual) != KeyComparisonResult.RightIsGreater;
        }

        /// <summary>
        /// Checks to see if Current Right >= rowToEqual
        /// </summary>
        private bool IsEqualOrGreaterForRight(NumberedGridRow rowToEqual, IEnumerator<NumberedGridRow> dataReader)
        {
            // Arguments are swapped compared with the left-side check: the result is LeftIsGreater
            // only when target > current.
            return CompareKeys(rowToEqual, dataReader.Current) != KeyComparisonResult.LeftIsGreater;
        }

        public DifferenceLogger Compare()
        {
            // Uses 10 as the difference row description limit.
            return Compare(10);
        }

        public DifferenceLogger Compare(int differenceRowDescriptionLimit)
        {
            #region Local Functions

            IEnumerable<NumberedGridRow> PrepareForIteration(
                IEnumerable<IGridRow> input)
            {
                // The lazy Select numbers rows from 1, so the first row has index 0 and row number
                // 1. Row number 0 is left to mean "no row" in one-sided pairs.
                return input.Select((row, index) => new NumberedGridRow(index + 1, row));
            }

            #endregion

            // Sorting is skipped when no keys are mapped; rows are then paired purely by position.
            if (_leftSortKeys.Any())
            {
                if (!_leftGrid.IsSorted(_leftSortKeys))
                {
                    _leftGrid.Sort(_leftSortKeys);
                }
            }

            if (_rightSortKeys.Any() && !_rightGrid.IsSorted(_rightSortKeys))
            {
                _rightGrid.Sort(_rightSortKeys);
            }

            var hasKeys = _keyComparers.Any();

            DifferenceLogger logger = null;
            try
            {
                logger = new DifferenceLogger(_comparison, _leftGrid.TypeHandlers, _rightGrid.TypeHandlers, differenceRowDescriptionLimit)
                {
                    IgnoreDifferentRows = IgnoreDifferentRows,
                    IgnoreAggregates = IgnoreAggregates,
                    IgnoreLeftOnlyRows = IgnoreLeftOnlyRows,
                    IgnoreRightOnlyRows = IgnoreRightOnlyRows
                };
                // Started before reading so that every row pair and aggregate result written below
                // goes into this logger.
                logger.StartWriting();

                using (var leftReader = PrepareForIteration(_leftGrid).GetEnumerator())
                {
                    using (var rightReader = PrepareForIteration(_rightGrid).GetEnumerator())
                    {
                        bool done = false;

                        // Each pass advances both readers by one row, so in the simple case row n
                        // of the left grid is paired with row n of the right grid.
                        while (!done)
                        {
                            var hasLeftData = leftReader.MoveNext();
                            var hasRightData = rightReader.MoveNext();

                            // EnsureKeyEquality can set either flag to false, in which case the
                            // branches below send the surviving side to FinishTable. For example,
                            // with left keys 1,3 and right keys 2,3, L1 and then R2 are logged as
                            // one-sided, and L3 is compared with R3.
                            if (hasKeys && hasLeftData && hasRightData)
                            {
                                EnsureKeyEquality(leftReader, rightReader, logger, ref hasRightData, ref hasLeftData);
                            }

                            if (hasLeftData && hasRightData)
                            {
                                CompareRow(leftReader, rightReader, logger);
                            }
                            else if (hasLeftData)
                            {
                                FinishTable(leftReader, AssociatedSource.Left, logger);
                            }
                            else if (hasRightData)
                            {
                                FinishTable(rightReader, AssociatedSource.Right, logger);
                            }
                            else
                            {
                                // Once FinishTable has drained one reader, the next pass finds
                                // both readers at their end and the loop stops.
                                done = true;
                            }
                        }
                    }
                }

                // Runs only after both grids are fully read, because the aggregates must include
                // every row from both sides.
                _aggregatorPairs.Select(x => x.Compare()).Each(logger.WriteAggregationResult);

                logger.StopWriting();
                return logger;
            }
            catch
            {
                // On failure the partly written logger is disposed before the exception is
                // rethrown. On success the caller owns the returned logger.
                logger?.Dispose();
                throw;
            }
        }

        private void CompareRow(
            IEnumerator<NumberedGridRow> leftReader, IEnumerator<NumberedGridRow> rightReader, IDifferenceLogger logger)
        {
            NumberedGridRow leftRow = leftReader.Current;
            NumberedGridRow rightRow = rightReader.Current;

            ValueComparisonResult result = CompareValues(leftRow.Row, rightRow.Row);

            if (result == ValueComparisonResult.NotEqual || IncludeEqualRows)
            {
                logger.WriteRowPair(
                    new GridRowPair(
                        leftRow.Row, rightRow.Row,
                        leftRow.RowNumber, rightRow.RowNumber),
                    result);
            }

            // Matched rows are accumulated whether or not they were logged, so aggregates cover
            // equal rows too.
            _aggregatorPairs.Each(x => x.Accumulate(leftRow.Row, rightRow.Row));
        }

        private void EnsureKeyEquality(IEnumerator<NumberedGridRow> leftReader,
            IEnumerator<NumberedGridRow> rightReader, IDifferenceLogger logger, ref bool gotRightRow, ref bool gotLeftRow)
        {
            NumberedGridRow leftRow = leftReader.Current;
            NumberedGridRow rightRow = rightReader.Current;

            KeyComparisonResult keyCompareResult = CompareKeys(leftRow, rightRow);

            // Only the side with the smaller key is advanced each time. The row it stops on may
            // overshoot the other side, so the keys are compared again and the other side may then
            // be read forward.
            while (keyCompareResult != KeyComparisonResult.Equal)
            {
                if (keyCompareResult == KeyComparisonResult.LeftIsGreater)
                {
                    gotRightRow = ReadUntilEqual(rightReader, leftRow, AssociatedSource.Right, logger, out rightRow);
                }
                else
                {
                    gotLeftRow = ReadUntilEqual(leftReader, rightRow, AssociatedSource.Left, logger, out leftRow);
                }

                // When either side runs out, the other side's current row stays unconsumed. The
                // main loop then logs it through FinishTable.
                if (!(gotLeftRow && gotRightRow))
                {
                    break;
                }

                keyCompareResult = CompareKeys(leftRow, rightRow);
            }
        }

        private ValueComparisonResult CompareValues(IGridRow leftRow, IGridRow rightRow)
        {
            var finalResult = ValueComparisonResult.Equal;

            // The Select is lazy, so returning on NotEqual means the remaining comparers are never
            // called.
            var results = _valueComparers.Select(valueComparer => valueComparer.Compare(leftRow, rightRow));
            foreach (var result in results)
            {
                switch (result)
                {
                    case ValueComparisonResult.WithinTolerance:
                        // WithinTolerance takes the place of Equal but never of NotEqual. An empty
                        // comparer list yields Equal.
                        finalResult = result;
                        break;
                    case ValueComparisonResult.NotEqual:
                        return result;
                }
            }

            return finalResult;
        }

        private KeyComparisonResult CompareKeys(NumberedGridRow leftRow, NumberedGridRow rightRow)
        {
            // Keys are compared in mapping order, column by column. A negative comparer result
            // means left < right, reported as RightIsGreater. With no key comparers the result is
            // Equal.
            var tempList = _keyComparers.Select(keyComparer => keyComparer.Compare(leftRow.Row, rightRow.Row));
            foreach (var s in tempList)
            {
                if (s < 0)
                {
                    return KeyComparisonResult.RightIsGreater;
                }

                if (s > 0)
                {
                    return KeyComparisonResult.LeftIsGreater;
                }
            }

            return KeyComparisonResult.Equal;
        }

        ~GridComparer()
        {
            // Called from the finalizer with disposing false, so neither grid is touched.
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing && !KeepGridObjectsAlive)
                {
                    _leftGrid?.Dispose();
                    _rightGrid?.Dispose();
                }

                _disposed = true;
            }
        }
    }
}
