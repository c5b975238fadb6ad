using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// The checks of a grid validation: per-row column checks, aggregate checks, and whether the
    /// grid must be empty.
    /// </summary>
    public class ValidationManifest
    {
        private const int SerializationVersion = 1;

        public ValidationManifest()
        {
            ValidationColumns = new List<ValidationColumn>();
            AggregateValidationColumns = new List<AggregatedValidationColumn>();
        }

        public IList<ValidationColumn> ValidationColumns { get; private set; }

        public IList<AggregatedValidationColumn> AggregateValidationColumns { get; private set; }

        public bool EmptySetRequired { get; set; }

        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(SerializationVersion);
            writer.Write(EmptySetRequired);
            writer.WriteList(ValidationColumns, (x, w) => x.Serialize(w));
            writer.WriteList(AggregateValidationColumns, (x, w) => x.Serialize(w));
        }

        public static ValidationManifest Deserialize(byte[] array)
        {
            return ArraySerializer.ReadFromByteArray(array, Deserialize);
        }

        public static ValidationManifest Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var version = reader.ReadInt32();
            if (version > 0)
            {
                return new ValidationManifest
                {
                    EmptySetRequired = reader.ReadBoolean(),
                    ValidationColumns = reader.ReadList(ValidationColumn.Deserialize),
                    AggregateValidationColumns = reader.ReadList(AggregatedValidationColumn.Deserialize)
                };
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize ValidationManifest instance with serialization version of {0}", version));
        }
    }
}
