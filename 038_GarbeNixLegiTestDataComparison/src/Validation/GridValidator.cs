using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// Checks every row of a grid against a validation manifest: a row fails when one of its
    /// column checks gives NotEqual, or, when the manifest requires an empty set, whenever it
    /// exists. Aggregate checks run over all rows.
    /// </summary>
    public class GridValidator
    {
        private readonly ValidationManifest _manifest;
        private readonly IGrid _grid;
        private readonly int _failureRowLimit;

        public GridValidator(ValidationManifest manifest, IGrid grid, int failureRowLimit)
        {
            if (manifest == null)
            {
                throw new ArgumentNullException("manifest");
            }

            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            _manifest = manifest;
            _grid = grid;
            _failureRowLimit = failureRowLimit;
        }

        public ValidationResult Validate()
        {
            var validators = _manifest.ValidationColumns.Select(x => x.CreateValidator(_grid.TypeHandlers)).ToList();
            var failureRows = new List<IGridRow>();
            var failureCount = 0;

            foreach (var row in _grid)
            {
                if (_manifest.EmptySetRequired || validators.Any(x => x.Validate(row) == ValueComparisonResult.NotEqual))
                {
                    failureCount++;
                    if (failureRows.Count < _failureRowLimit)
                    {
                        failureRows.Add(row);
                    }
                }
            }

            var aggregationResults = _manifest.AggregateValidationColumns.Select(x => x.Aggregate(_grid)).ToList();
            return new ValidationResult(_grid.CreateCompatibleGrid(failureRows), aggregationResults, failureCount);
        }
    }
}
