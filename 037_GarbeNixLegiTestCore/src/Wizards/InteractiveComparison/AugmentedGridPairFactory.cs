/*
 * Turns two result grids into a highlighted IAugmentedGridPair. A GridComparer produces a
 * DifferenceLog, and the log is shown twice through DifferenceLogGrid views, one per side. Key and
 * faded columns are then marked, and rows and cells are colored from the same log, using each row
 * pair's position in the log as its row index in both grids. Each step that creates disposable
 * objects disposes them and rethrows when a later step fails; on success the caller owns the pair
 * and, through it, both grids.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Media;
using App.Validation;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.RowStoreGrid.UI;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    public static class AugmentedGridPairFactory
    {
        /// <summary>
        ///     Takes two results and returns an <see cref="AugmentedGridPair" />.
        /// </summary>
        /// <param name="manifest">The manifest returned for the comparison.</param>
        /// <param name="expectedGrid">An expected results grid.</param>
        /// <param name="actualGrid">An actual results grid.</param>
        /// <param name="highlightColors">A metadata object describing how to color the grids.</param>
        /// <param name="rowLimit">A number of different rows at which the comparison will halt.</param>
		/// <param name="includeEqualRows">If true, will write equal rows to the log.</param>
        public static IAugmentedGridPair Create(
            ComparisonManifest manifest,
            IGrid expectedGrid,
            IGrid actualGrid,
            GridHighlightColors highlightColors,
            int rowLimit,
            bool includeEqualRows,
            bool ignoreExpectedOnlyRows,
            bool ignoreActualOnlyRows,
            bool ignoreDifferentRows)
        {
            // Only the reference arguments are checked; rowLimit and the flags are passed on as
            // given.
            if (manifest == null)
                throw new ArgumentNullException("manifest");
            if (expectedGrid == null)
                throw new ArgumentNullException("expectedGrid");
            if (actualGrid == null)
                throw new ArgumentNullException("actualGrid");
            if (highlightColors == null)
                throw new ArgumentNullException("highlightColors");

			// Built outside the try because the factory owns nothing yet that would need
			// disposing; the comparer is already disposed inside CreateDifferenceLog.
			var differenceLog = CreateDifferenceLog(manifest, expectedGrid, actualGrid, rowLimit,
				includeEqualRows);
            // Stays null if CreateAugmentedGridPair throws, in which case that method has already
            // disposed its own grids.
            AugmentedGridPair augmentedGridPair = null;
            try
            {
                // dispose grids in failure
                augmentedGridPair = CreateAugmentedGridPair(manifest, differenceLog, highlightColors);

                // mark key and faded columns
                ApplyColumnTypeIndexes(manifest, augmentedGridPair);

                // color rows and cells
                ApplyRowAndCellHighlights(manifest, augmentedGridPair, differenceLog, highlightColors,
                    ignoreExpectedOnlyRows,
                    ignoreActualOnlyRows,
                    ignoreDifferentRows);

                return augmentedGridPair;
            }
            catch
            {
                // Disposing the pair disposes both grids, which covers failures in the column and
                // highlight steps.
                augmentedGridPair?.Dispose();
                throw;
            }
        }

        /// <summary>
        /// The grids created here are handed to the AugmentedGridPair, which disposes them, so they
        /// are deliberately not disposed on success.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "Ownership is transferred.")]
        private static AugmentedGridPair CreateAugmentedGridPair(ComparisonManifest manifest,
            DifferenceLog differenceLog, GridHighlightColors highlightColors)
        {
            AugmentedGrid leftGrid = null;
            AugmentedGrid rightGrid = null;
            try
            {
                // Both grids read the same log; AssociatedSource selects which side's rows each
                // one presents.
                leftGrid = new AugmentedGrid(
                    new DifferenceLogGrid(manifest, differenceLog, AssociatedSource.LeftGrid), highlightColors);
                rightGrid = new AugmentedGrid(
                    new DifferenceLogGrid(manifest, differenceLog, AssociatedSource.RightGrid),
                    highlightColors);

                return new AugmentedGridPair(leftGrid, rightGrid,
                    differenceLog.LeftOnlyRows,
                    differenceLog.RightOnlyRows,
                    differenceLog.DifferentRows,
                    differenceLog.AggregatesOutOfTolerance,
                    differenceLog.AggregationPairResults);
            }
            catch
            {
                // Covers a throw from the second grid or from the pair constructor; a grid that is
                // still null is skipped.
                leftGrid?.Dispose();
                rightGrid?.Dispose();
                throw;
            }
        }

		private static DifferenceLog CreateDifferenceLog(ComparisonManifest manifest, IGrid expectedGrid, IGrid actualGrid,
			int rowLimit, bool includeEqualRows)
        {
            // The comparer is disposed in the finally block, after the log has been taken from it.
            GridComparer comparer = new GridComparer(manifest, expectedGrid, actualGrid);
            try
            {
                // Both options are set before Compare runs; includeEqualRows decides whether equal
                // row pairs are written into the log.
                comparer.IncludeEqualRows = includeEqualRows;
                comparer.KeepGridObjectsAlive = true;
                // rowLimit is passed to StopWritingAndGetLog, which returns the finished log.
                return comparer.Compare().StopWritingAndGetLog(rowLimit);
            }
            finally
            {
                comparer?.Dispose();
            }
        }

        /// <summary>
        /// Walks the log once, with i as the row position shared by both grids. A pair missing its
        /// left row colors the whole actual-grid row, and one missing its right row colors the
        /// expected-grid row. A complete pair is compared column by column, and only cells that are
        /// not Equal get a color, added to both grids at the same reference. Each ignore flag
        /// suppresses only its own kind of highlight.
        /// </summary>
        private static void ApplyRowAndCellHighlights(ComparisonManifest manifest, IAugmentedGridPair pair,
            DifferenceLog log, GridHighlightColors highlightColors,
            bool ignoreExpectedOnlyRows,
            bool ignoreActualOnlyRows,
            bool ignoreDifferentRows)
        {
            // One comparer per comparison column mapping, built once and reused for every row;
            // list position j follows mapping order.
            var comparers = manifest.ComparisonColumnMappings
                .Select(x => x.CreateComparer(log.LeftTypeHandlers, log.RightTypeHandlers))
                .ToList();

            // Starts at -1 because it is incremented at the top of each iteration, which gives 0
            // for the first log entry.
            int i = -1;
            int keyColumnCount = manifest.KeyColumnMappings.Count;

            foreach (var rowPair in log)
            {
                i++;

                // A missing left (expected) row means an actual-only row, so it is governed by
                // ignoreActualOnlyRows and colored with ExpectedRowNull on the actual grid.
                if (rowPair.LeftRow == null)
                {
                    if (highlightColors.ExpectedRowNull.HasValue && !ignoreActualOnlyRows)
                    {
                        pair.ActualGrid.RowHighlights.Add(i, highlightColors.ExpectedRowNull.Value);
                    }
                }
                else if (rowPair.RightRow == null)
                {
                    if (highlightColors.ActualRowNull.HasValue && !ignoreExpectedOnlyRows)
                    {
                        pair.ExpectedGrid.RowHighlights.Add(i, highlightColors.ActualRowNull.Value);
                    }
                }
                else if(!ignoreDifferentRows)
                {
                    // Reached only for pairs that have both rows, and only when different rows are
                    // not ignored.
                    for (int j = 0; j < comparers.Count; j++)
                    {
                        var comparer = comparers[j];

                        // comparison columns follow the key columns
                        int columnIndex = j + keyColumnCount;

                        // With two key columns, comparer 0 compares and colors grid column 2.
                        var result = comparer.Compare(rowPair.LeftRow, rowPair.RightRow);
                        // Only Equal changes control flow, by skipping the cell; WithinTolerance
                        // and every other result fall through to coloring.
                        switch (result)
                        {
                            case ValueComparisonResult.Equal:
                                continue;
                            case ValueComparisonResult.WithinTolerance:
                                break;
                            default:
                                break;
                        }

                        // Any result other than Equal and WithinTolerance, including NotEqual,
                        // takes the NotEqual color.
                        Color? highlightColor =
                            result == ValueComparisonResult.WithinTolerance
                                ? highlightColors.WithinTolerance
                                : highlightColors.NotEqual;

                        // also handles null colors (i.e. deactivated highlights)
                        if (highlightColor != null)
                        {
                            // CellReference takes the column first, then the log row position.
                            var cellReference = new CellReference(columnIndex, i);

                            pair.ExpectedGrid.CellHighlights.Add(cellReference,
                                highlightColor.Value);
                            pair.ActualGrid.CellHighlights.Add(cellReference,
                                highlightColor.Value);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Marks the leading key columns as key indexes and the columns after the key and
        /// comparison columns as faded, identically on both grids.
        /// </summary>
        private static void ApplyColumnTypeIndexes(ComparisonManifest manifest,
            IAugmentedGridPair pair)
        {
            // Key columns occupy the first KeyColumnMappings.Count positions, e.g. indexes 0 and 1
            // for two keys.
            for (int i = 0; i < manifest.KeyColumnMappings.Count; i++)
            {
                pair.ExpectedGrid.KeyIndexes.Add(i);
                pair.ActualGrid.KeyIndexes.Add(i);
            }

            // Uses the wider of the two grids so both sides receive the same faded indexes.
            int columnCount = Math.Max(pair.ExpectedGrid.Grid.ColumnCount, pair.ActualGrid.Grid.ColumnCount);
            // For example, two key and three comparison columns make column 5 the first faded one.
            int firstFadedColumn = manifest.KeyColumnMappings.Count + manifest.ComparisonColumnMappings.Count;

            foreach (int i in Enumerable.Range(firstFadedColumn, columnCount))
            {
                pair.ExpectedGrid.FadedIndexes.Add(i);
                pair.ActualGrid.FadedIndexes.Add(i);
            }
        }
    }
}
