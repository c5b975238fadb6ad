using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// A column of a grid checked against a fixed value (ComparableValue) by a comparison type:
    /// the cell value is the left side, the fixed value the right side.
    /// </summary>
    public abstract class ValidationColumnBase
    {
        protected ValidationColumnBase(int columnIndex, ValueComparisonType comparisonType, string comparerData, object comparableValue)
        {
            ColumnIndex = columnIndex;
            ComparisonType = comparisonType;
            ComparerData = comparerData;
            ComparableValue = comparableValue;
        }

        public int ColumnIndex { get; private set; }

        public ValueComparisonType ComparisonType { get; private set; }

        public string ComparerData { get; private set; }

        public object ComparableValue { get; private set; }

        /// <summary>
        /// Creates the comparer of a value of the given type with ComparableValue.
        /// </summary>
        protected Func<object, object, ValueComparisonResult> CreateComparer(Type valueType)
        {
            var comparableType = ComparableValue == null ? valueType : ComparableValue.GetType();
            var compatibleType = TypeCompatibilityMap.GetComparisonType(valueType, comparableType);
            var compare = compatibleType == null ? null : ValueComparerFactory.Create(compatibleType, ComparisonType, ComparerData);
            if (compare == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Values of the type '{0}' cannot be validated by '{1}'.", valueType, ComparisonType));
            }

            return compare;
        }

        protected void SerializeBase(BinaryWriter writer)
        {
            writer.Write(ColumnIndex);
            writer.Write((int)ComparisonType);
            writer.Write(ComparerData ?? string.Empty);
            var type = ComparableValue == null ? null : ComparableValue.GetType();
            writer.Write(type == null ? string.Empty : type.AssemblyQualifiedName);
            if (type != null)
            {
                TypeHandlerFactory.Create(type).Write(ComparableValue, writer);
            }
        }

        protected static void DeserializeBase(BinaryReader reader, out int columnIndex, out ValueComparisonType comparisonType, out string comparerData, out object comparableValue)
        {
            columnIndex = reader.ReadInt32();
            comparisonType = (ValueComparisonType)reader.ReadInt32();
            comparerData = reader.ReadString();
            var typeName = reader.ReadString();
            comparableValue = typeName.Length == 0 ? null : TypeHandlerFactory.Create(Type.GetType(typeName, true)).Read(reader);
        }
    }

    /// <summary>
    /// Checks the value of one column of each row.
    /// </summary>
    public class ValidationColumn : ValidationColumnBase
    {
        private const int SerializationVersion = 1;

        public ValidationColumn(int columnIndex, ValueComparisonType comparisonType, string comparerData, object comparableValue)
            : base(columnIndex, comparisonType, comparerData, comparableValue)
        {
        }

        public IValueValidator CreateValidator(IList<ITypeHandler> typeHandlers)
        {
            if (typeHandlers == null)
            {
                throw new ArgumentNullException("typeHandlers");
            }

            return new ValueValidator(ColumnIndex, ComparableValue, CreateComparer(typeHandlers[ColumnIndex].ColumnType));
        }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            SerializeBase(writer);
        }

        public static ValidationColumn Deserialize(BinaryReader reader)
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
                return new ValidationColumn(columnIndex, comparisonType, comparerData, comparableValue);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize ValidationColumn instance with serialization version of {0}", version));
        }

        private sealed class ValueValidator : IValueValidator
        {
            private readonly object _comparableValue;
            private readonly Func<object, object, ValueComparisonResult> _compare;

            public ValueValidator(int columnIndex, object comparableValue, Func<object, object, ValueComparisonResult> compare)
            {
                ColumnIndex = columnIndex;
                _comparableValue = comparableValue;
                _compare = compare;
            }

            public int ColumnIndex { get; private set; }

            public ValueComparisonResult Validate(IGridRow row)
            {
                return Validate(row[ColumnIndex]);
            }

            public ValueComparisonResult Validate(object value)
            {
                return _compare(value, _comparableValue);
            }
        }
    }
}
