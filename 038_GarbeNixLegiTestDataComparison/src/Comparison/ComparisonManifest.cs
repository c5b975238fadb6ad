namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Defines the columns that will be used for the key in the comparison and which columns are
    /// available to be compared. The column that are compared must be specified otherwise no
    /// comparison will occur.
    /// </summary>
    public class ComparisonManifest
    {
        private IList<KeyColumnMapping> keyColumnMappings;
        private IList<ComparisonColumnMapping> comparisonColumnMappings;
        private IList<AggregatedComparisonColumnMapping> aggreagateComparisonColumns;

        private const int SerializationVersion = 2;

        /// <summary>
        /// Initializes a new instance of the <see cref="ComparisonManifest"/> class.
        /// </summary>
        public ComparisonManifest()
        {
            // Each list starts empty, so a new manifest compares nothing until mappings are added.
            this.KeyColumnMappings = new List<KeyColumnMapping>();
            this.ComparisonColumnMappings = new List<ComparisonColumnMapping>();
            this.AggregateComparisonColumnMappings = new List<AggregatedComparisonColumnMapping>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ComparisonManifest"/> class.
        /// </summary>
        private ComparisonManifest(ComparisonManifest source)
        {
            // A shallow clone: the lists are new, but the mapping objects in them are shared with
            // the source.
            this.KeyColumnMappings = new List<KeyColumnMapping>(source.KeyColumnMappings);
            this.ComparisonColumnMappings = new List<ComparisonColumnMapping>(source.ComparisonColumnMappings);
            this.AggregateComparisonColumnMappings = new List<AggregatedComparisonColumnMapping>(source.AggregateComparisonColumnMappings);
        }

        /// <summary>
        /// Gets or sets the key column mappings.
        /// </summary>
        /// <value>The key column mappings.</value>
        public IList<KeyColumnMapping> KeyColumnMappings
        {
            get { return this.keyColumnMappings; }
            // The private setters exist for the object initializer in Deserialize, which replaces
            // the lists with the ones read.
            private set { keyColumnMappings = value; }
        }

        /// <summary>
        /// Gets or sets the comparison column mappings.
        /// </summary>
        /// <value>Comparison column mappings</value>
        public IList<ComparisonColumnMapping> ComparisonColumnMappings
        {
            get { return this.comparisonColumnMappings; }
            private set { comparisonColumnMappings = value; }
        }

        /// <summary>
        /// Gets or sets the aggregate comparison column mappings.
        /// </summary>
        /// <value>The aggregate comparison column mappings.</value>
        public IList<AggregatedComparisonColumnMapping> AggregateComparisonColumnMappings
        {
            get { return aggreagateComparisonColumns; }
            private set { aggreagateComparisonColumns = value; }
        }

        /// <summary>
        /// Clones this comparison manifest.
        /// </summary>
        /// <returns>Clone of this comparison manifest.</returns>
        public ComparisonManifest Clone()
        {
            return new ComparisonManifest(this);
        }

        /// <summary>
        /// Serialize this class to the output stream specified.
        /// </summary>
        /// <param name="writer">Writer to write to.</param>
        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Serialization version
            writer.Write(SerializationVersion);

            // The three lists are written in a fixed order. Deserialize reads them back in that
            // same order.
            writer.WriteList(this.KeyColumnMappings, (x, w) => x.Serialize(w));
            writer.WriteList(this.ComparisonColumnMappings, (x, w) => x.Serialize(w));
            writer.WriteList(this.AggregateComparisonColumnMappings, (x, w) => x.Serialize(w));
        }

        /// <summary>
        /// New comparison manifest instance from a serialized version.
        /// </summary>
        /// <param name="array">Serialized data to create the comparison manifest from.</param>
        /// <returns>Comparison manifest deserialized from serialized data.</returns>
        public static ComparisonManifest Deserialize(byte[] array)
        {
            // ReadFromByteArray throws ArgumentNullException when the array is null.
            return ArraySerializer.ReadFromByteArray(array, Deserialize);
        }

        /// <summary>
        /// New comparison manifest instance from a serialized version.
        /// </summary>
        /// <param name="reader">Binary stream.</param>
        /// <returns>Comparison manifest deserialized from serialized data.</returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId="ComparisonManifest", Justification="Is correct.")]
        public static ComparisonManifest Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var serializationVersion = reader.ReadInt32();

            if (serializationVersion > 0)
            {
                // Version 1
                return
                    new ComparisonManifest
                    {
                        KeyColumnMappings = reader.ReadList(KeyColumnMapping.Deserialize),
                        ComparisonColumnMappings = reader.ReadList(ComparisonColumnMapping.Deserialize),
                        AggregateComparisonColumnMappings = reader.ReadList(AggregatedComparisonColumnMapping.Deserialize)
                    };
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize ComparisonManifest instance with serialization version of {0}", serializationVersion));

        }
    }
}
