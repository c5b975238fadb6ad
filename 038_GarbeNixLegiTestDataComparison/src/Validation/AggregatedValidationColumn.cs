using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// Checks an aggregate (sum, count, ...) of one column over all rows against ComparableValue.
    /// </summary>
    public class AggregatedValidationColumn : ValidationColumnBase
    {
        private const int SerializationVersion = 1;

        public AggregatedValidationColumn(int columnIndex, ValueComparisonType comparisonType, string comparerData, object comparableValue, AggregationType aggregationType)
            : base(columnIndex, comparisonType, comparerData, comparableValue)
        {
            AggregationType = aggregationType;
        }

        public AggregationType AggregationType { get; private set; }

        /// <summary>
        /// Aggregates the column of every row and compares the aggregate with ComparableValue as double values.
        /// </summary>
        public AggregationResult Aggregate(IEnumerable<IGridRow> rows)
        {
            if (rows == null)
            {
                throw new ArgumentNullException("rows");
            }

            var aggregator = AggregatorFactory.Create(AggregationType);
            foreach (var row in rows)
            {
                aggregator.Add(row[ColumnIndex]);
            }

            var compare = CreateComparer(typeof(double));
            var comparable = ComparableValue == null ? null : (object)Convert.ToDouble(ComparableValue, CultureInfo.InvariantCulture);
            var value = aggregator.Result;
            return new AggregationResult(ColumnIndex, AggregationType, value, compare(value, comparable));
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            SerializeBase(writer);
            writer.Write((int)AggregationType);
        }

        public static AggregatedValidationColumn Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version > 0)
            {
                int columnIndex;
                ValueComparisonType comparisonType;
                string comparerData;
                object comparableValue;
                DeserializeBase(reader, out columnIndex, out comparisonType, out comparerData, out comparableValue);
                return new AggregatedValidationColumn(columnIndex, comparisonType, comparerData, comparableValue, (AggregationType)reader.ReadInt32());
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize AggregatedValidationColumn instance with serialization version of {0}", version));
        }
    }
}
