using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// Result of a grid validation: the number of failed rows, the first failed rows (up to the
    /// validator's limit) and the aggregate results.
    /// </summary>
    public class ValidationResult
    {
        private const int SerializationVersion = 1;

        public ValidationResult(IGrid validationFailureRows, IList<AggregationResult> aggregationResults, int actualValidationFailureCount)
        {
            if (validationFailureRows == null)
            {
                throw new ArgumentNullException("validationFailureRows");
            }

            if (aggregationResults == null)
            {
                throw new ArgumentNullException("aggregationResults");
            }

            ValidationFailureRows = validationFailureRows;
            AggregationResults = aggregationResults;
            ActualValidationFailureCount = actualValidationFailureCount;
        }

        public IGrid ValidationFailureRows { get; private set; }

        public IList<AggregationResult> AggregationResults { get; private set; }

        public int ActualValidationFailureCount { get; private set; }

        /// <summary>
        /// Lists up to rowLimit failed rows, one a line, as "Row n: value, value, ...".
        /// </summary>
        public string FormatErrorRows(int rowLimit)
        {
            var lines = ValidationFailureRows.Take(Math.Max(rowLimit, 0))
                .Select((row, i) => string.Format(CultureInfo.CurrentCulture, "Row {0}: {1}", i + 1,
                    string.Join(", ", row.Select(value => value == null || value == DBNull.Value ? "<null>" : Convert.ToString(value, CultureInfo.CurrentCulture)))));
            return string.Join(Environment.NewLine, lines);
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(ActualValidationFailureCount);
            writer.WriteList(AggregationResults, (x, w) => x.Serialize(w));
            var grid = ValidationFailureRows as Grid;
            if (grid == null)
            {
                throw new InvalidOperationException("Only grids of the type Grid can be serialized.");
            }

            grid.Serialize(writer);
        }

        public static ValidationResult Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version > 0)
            {
                var failureCount = reader.ReadInt32();
                var aggregationResults = reader.ReadList(AggregationResult.Deserialize);
                return new ValidationResult(Grid.Deserialize(reader, false), aggregationResults, failureCount);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize ValidationResult instance with serialization version of {0}", version));
        }
    }
}
