namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;

    /// <summary>
    /// Class that represents a mapping between compared columns.
    /// </summary>
    public class ComparisonColumnMapping : ComparisonColumnMappingBase
    {
        /// <summary>
        /// Version 2 added the column names. Deserialize still accepts version 1 data, in which the
        /// names are missing.
        /// </summary>
        private const int SerializationVersion = 2;
        /// <summary>
        /// Initializes a new instance of the <see cref="ComparisonColumnMapping"/> class.
        /// </summary>
        /// <param name="leftColumnIndex">The left column index.</param>
        /// <param name="rightColumnIndex">The right column index.</param>
        /// <param name="comparisonType">Comparison type.</param>
        /// <param name="comparerData">Comparer type.</param>
        /// <param name="leftColumnName">Left column name.</param>
        /// <param name="rightColumnName">Right column name.</param>
        public ComparisonColumnMapping(int leftColumnIndex, int rightColumnIndex, ValueComparisonType comparisonType, string comparerData, string leftColumnName, string rightColumnName)
            : base(leftColumnIndex, rightColumnIndex, comparisonType, comparerData, leftColumnName, rightColumnName)
        {
        }

        /// <summary>
        /// Copies a mapping into a new mapping with a different left column.
        /// </summary>
        /// <param name="existing">The existing. This value cannot be null.
        /// </param>
        /// <param name="newIndex">The new left index.</param>
        /// <param name="newColumnName">New column name.</param>
        /// <returns>
        /// New comparison column mapping.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification="Makes it clearer.")]
        public static ComparisonColumnMapping ChangeLeftIndex(ComparisonColumnMapping existing, int newIndex, string newColumnName)
        {
            if (existing == null)
            {
                throw new ArgumentNullException("existing");
            }

            // The comparison type and comparer data are carried over unchanged; only the left side
            // is replaced.
            return new ComparisonColumnMapping(newIndex, existing.RightColumnIndex, existing.ComparisonType, existing.ComparerData, newColumnName, existing.RightColumnName);
        }

        /// <summary>
        /// Copies a mapping into a new mapping with a different right column.
        /// </summary>
        /// <param name="existing">The existing. This value cannot be null.
        /// </param>
        /// <param name="newIndex">The new right index.</param>
        /// <param name="newColumnName">New column name.</param>
        /// <returns>
        /// New comparison column mapping.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification="Makes it clearer.")]
        public static ComparisonColumnMapping ChangeRightIndex(ComparisonColumnMapping existing, int newIndex, string newColumnName)
        {
            if (existing == null)
            {
                throw new ArgumentNullException("existing");
            }

            return new ComparisonColumnMapping(existing.LeftColumnIndex, newIndex, existing.ComparisonType, existing.ComparerData, existing.LeftColumnName, newColumnName);
        }

        /// <summary>
        /// Serializes this instance to the byte array.
        /// </summary>
        /// <param name="writer">To write to.</param>
        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Serialization version
            writer.Write(SerializationVersion);

            writer.Write(LeftColumnIndex);
            writer.Write(RightColumnIndex);
            writer.Write((int)ComparisonType);
            // BinaryWriter.Write(string) throws on null, so ComparerData and both column names
            // must not be null when serializing.
            writer.Write(ComparerData);
            writer.Write(LeftColumnName);
            writer.Write(RightColumnName);
        }

        /// <summary>
        /// Creates a new <see cref="ComparisonColumnMapping"/> instance from serialized data.
        /// </summary>
        /// <param name="reader">The reader to read from. This value cannot be null.</param>
        /// <returns>
        /// New <see cref="ComparisonColumnMapping"/> instance.
        /// </returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ComparisonColumnMapping", Justification="Is correct.")]
        public static ComparisonColumnMapping Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var serializationVersion = reader.ReadInt32();

            if (serializationVersion > 0)
            {
                // Version 1
                var leftColIndex = reader.ReadInt32();
                var rightColIndex = reader.ReadInt32();

                var comparisonType = (ValueComparisonType)reader.ReadInt32();
                var comparerData = reader.ReadString();

                // Version 1 data has no names, so they default to empty strings and are never left
                // null.
                var leftColName = String.Empty;
                var rightColName = String.Empty;

                // The version test must come before these reads. Reading names from a version 1
                // record would use up the bytes of the next record.
                if (serializationVersion > 1)
                {
                    // Version 2
                    leftColName = reader.ReadString();
                    rightColName = reader.ReadString();
                }

                return new ComparisonColumnMapping(leftColIndex, rightColIndex, comparisonType, comparerData, leftColName, rightColName);
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize ComparisonColumnMapping instance with serialization version of {0}", serializationVersion));
        }
    }
}
