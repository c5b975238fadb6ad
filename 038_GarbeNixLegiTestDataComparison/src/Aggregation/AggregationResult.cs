using System;
using System.Globalization;
using System.IO;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// An aggregate of one validated column and the result of checking it.
    /// </summary>
    public class AggregationResult
    {
        private const int SerializationVersion = 1;

        public AggregationResult(int columnIndex, AggregationType aggregationType, double? value, ValueComparisonResult result)
        {
            ColumnIndex = columnIndex;
            AggregationType = aggregationType;
            Value = value;
            Result = result;
        }

        public int ColumnIndex { get; private set; }

        public AggregationType AggregationType { get; private set; }

        public double? Value { get; private set; }

        public ValueComparisonResult Result { get; private set; }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(ColumnIndex);
            writer.Write((int)AggregationType);
            writer.Write(Value.HasValue);
            writer.Write(Value ?? 0d);
            writer.Write((int)Result);
        }

        public static AggregationResult Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version > 0)
            {
                var columnIndex = reader.ReadInt32();
                var aggregationType = (AggregationType)reader.ReadInt32();
                var hasValue = reader.ReadBoolean();
                var value = reader.ReadDouble();
                return new AggregationResult(columnIndex, aggregationType, hasValue ? value : (double?)null, (ValueComparisonResult)reader.ReadInt32());
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize AggregationResult instance with serialization version of {0}", version));
        }
    }
}
