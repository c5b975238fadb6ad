using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Aggregation;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// A left and a right column whose aggregates (sum, count, ...) over all rows are compared.
    /// </summary>
    public class AggregatedComparisonColumnMapping : ComparisonColumnMappingBase
    {
        private const int SerializationVersion = 1;

        public AggregatedComparisonColumnMapping(int leftColumnIndex, int rightColumnIndex, ValueComparisonType comparisonType, string comparerData, AggregationType aggregationType, string leftColumnName, string rightColumnName)
            : base(leftColumnIndex, rightColumnIndex, comparisonType, comparerData, leftColumnName, rightColumnName)
        {
            AggregationType = aggregationType;
        }

        public AggregationType AggregationType { get; private set; }

        /// <summary>
        /// Creates the pair of aggregators that accumulate the two columns and compare the totals
        /// as double values.
        /// </summary>
        public IAggregatorPair CreateAggregator(IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            Type comparisonType;
            int leftColumnIndex;
            int rightColumnIndex;
            ResolveColumns(leftTypeHandlers, rightTypeHandlers, out leftColumnIndex, out rightColumnIndex, out comparisonType);

            if (!AggregatorFactory.CanHandleType(comparisonType))
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Values of the type '{0}' cannot be aggregated.", comparisonType.FullName));
            }

            var compare = ValueComparerFactory.Create(typeof(double), ComparisonType, ComparerData);
            if (compare == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Aggregates cannot be compared by '{0}'.", ComparisonType));
            }

            return new AggregatorPair(AggregationType, leftColumnIndex, rightColumnIndex, compare);
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(LeftColumnIndex);
            writer.Write(RightColumnIndex);
            writer.Write((int)ComparisonType);
            writer.Write(ComparerData ?? string.Empty);
            writer.Write((int)AggregationType);
            writer.Write(LeftColumnName ?? string.Empty);
            writer.Write(RightColumnName ?? string.Empty);
        }

        public static AggregatedComparisonColumnMapping Deserialize(BinaryReader reader)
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
                var comparisonType = (ValueComparisonType)reader.ReadInt32();
                var comparerData = reader.ReadString();
                var aggregationType = (AggregationType)reader.ReadInt32();
                var leftColumnName = reader.ReadString();
                var rightColumnName = reader.ReadString();
                return new AggregatedComparisonColumnMapping(leftColumnIndex, rightColumnIndex, comparisonType, comparerData, aggregationType, leftColumnName, rightColumnName);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize AggregatedComparisonColumnMapping instance with serialization version of {0}", serializationVersion));
        }
    }
}
