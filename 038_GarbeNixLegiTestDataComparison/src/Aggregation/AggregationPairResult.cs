using System;
using System.Globalization;
using System.IO;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// The two aggregates of a column pair and the result of comparing them.
    /// </summary>
    public class AggregationPairResult
    {
        private const int SerializationVersion = 1;

        public AggregationPairResult(int leftColumnIndex, int rightColumnIndex, AggregationType aggregationType, double? leftValue, double? rightValue, ValueComparisonResult result)
        {
            LeftColumnIndex = leftColumnIndex;
            RightColumnIndex = rightColumnIndex;
            AggregationType = aggregationType;
            LeftValue = leftValue;
            RightValue = rightValue;
            Result = result;
        }

        public int LeftColumnIndex { get; private set; }

        public int RightColumnIndex { get; private set; }

        public AggregationType AggregationType { get; private set; }

        public double? LeftValue { get; private set; }

        public double? RightValue { get; private set; }

        public ValueComparisonResult Result { get; private set; }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(LeftColumnIndex);
            writer.Write(RightColumnIndex);
            writer.Write((int)AggregationType);
            WriteValue(writer, LeftValue);
            WriteValue(writer, RightValue);
            writer.Write((int)Result);
        }

        public static AggregationPairResult Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var serializationVersion = reader.ReadInt32();
            if (serializationVersion > 0)
            {
                var leftColumnIndex = reader.ReadInt32();
                var rightColumnIndex = reader.ReadInt32();
                var aggregationType = (AggregationType)reader.ReadInt32();
                var leftValue = ReadValue(reader);
                var rightValue = ReadValue(reader);
                var result = (ValueComparisonResult)reader.ReadInt32();
                return new AggregationPairResult(leftColumnIndex, rightColumnIndex, aggregationType, leftValue, rightValue, result);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize AggregationPairResult instance with serialization version of {0}", serializationVersion));
        }

        private static void WriteValue(BinaryWriter writer, double? value)
        {
            writer.Write(value.HasValue);
            if (value.HasValue)
            {
                writer.Write(value.Value);
            }
        }

        private static double? ReadValue(BinaryReader reader)
        {
            return reader.ReadBoolean() ? reader.ReadDouble() : (double?)null;
        }
    }
}
