namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.Data.SqlTypes;
    using System.IO;
    using Microsoft.SqlServer.Types;
    using GarbeNix.Common.Sql.RowStoreGrid;

    /// <summary>
    /// Methods used to extend the reading from, and writing to, a binary data stream.
    /// </summary>
    [Serializable]
    public static class BinaryReaderWriterExtensions
    {
        /// <summary>
        /// Reads the sort transform GUID.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns><see cref="SortTransformGuid"/></returns>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="reader"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error, including when the end of the stream is reached, occurs.
        /// </exception>
        public static SortTransformGuid ReadSortTransformGuid(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Exactly 16 bytes are taken, matching what the SortTransformGuid writer emits through
            // ToByteArray. ReadBytes returns a shorter array at end of stream rather than
            // throwing, so a truncated stream reaches the constructor with fewer bytes.
            return new SortTransformGuid(reader.ReadBytes(16));
        }

        /// <summary>
        /// Reads the SQL geography.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns><see cref="SqlGeography"/></returns>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="reader"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error, including when the end of the stream is reached, occurs.
        /// </exception>
        public static SqlGeography ReadSqlGeography(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Geography travels as a length-prefixed string produced by Write(SqlGeography), which
            // stores value.ToString() behind "SRID=n;", as the text alone holds no spatial
            // reference id. Text without that prefix, as older streams hold, parses as before.
            // Reader and writer must keep the same text form or existing streams stop parsing.
            string text = reader.ReadString();
            int separator = text.StartsWith("SRID=", StringComparison.Ordinal) ? text.IndexOf(';') : -1;
            return separator < 0 ? SqlGeography.Parse(text) : SqlGeography.STGeomFromText(new SqlChars(text.Substring(separator + 1)),
                int.Parse(text.Substring(5, separator - 5), System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Reads the SQL geometry.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns><see cref="SqlGeometry"/></returns>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="reader"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error, including when the end of the stream is reached, occurs.
        /// </exception>
        public static SqlGeometry ReadSqlGeometry(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Mirrors Write(SqlGeometry): the value is stored as its ToString() text behind
            // "SRID=n;" with a length prefix, so any change to one side must be made to the other.
            // Text without that prefix, as older streams hold, parses as before.
            string text = reader.ReadString();
            int separator = text.StartsWith("SRID=", StringComparison.Ordinal) ? text.IndexOf(';') : -1;
            return separator < 0 ? SqlGeometry.Parse(text) : SqlGeometry.STGeomFromText(new SqlChars(text.Substring(separator + 1)),
                int.Parse(text.Substring(5, separator - 5), System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Reads the SQL global unique identifier.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns><see cref="SqlGuid"/></returns>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="reader"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error, including when the end of the stream is reached, occurs.
        /// </exception>
        public static SqlGuid ReadSqlGuid(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // SqlGuid is stored as its 16 raw bytes from ToByteArray, so the byte order here must
            // match the writer. A short read at end of stream gives fewer than 16 bytes instead of
            // an end-of-stream exception.
            return new SqlGuid(reader.ReadBytes(16));
        }

        /// <summary>
        /// Reads the SQL hierarchy id.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns><see cref="SqlHierarchyId"/></returns>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="reader"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error, including when the end of the stream is reached, occurs.
        /// </exception>
        public static SqlHierarchyId ReadSqlHierarchyId(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Hierarchy ids round-trip through their string form, written by
            // Write(SqlHierarchyId).
            return SqlHierarchyId.Parse(reader.ReadString());
        }

        /// <summary>
        /// Writes the specified value.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="writer"/> or <paramref name="value"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error occurs, or when the output stream is closed or disposed.
        /// </exception>
        public static void Write(this BinaryWriter writer, SqlGeography value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // The cast to object makes this a reference check, so it does not go through an
            // operator overload on the spatial type. A SQL-null instance that is not a null
            // reference still passes.
            if ((object)value == null)
            {
                throw new ArgumentNullException("value");
            }

            // This is the text form ReadSqlGeography parses back; a SQL-null value has no
            // spatial reference id and is written as its text alone.
            writer.Write(value.IsNull ? value.ToString() : "SRID=" + value.STSrid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + ";" + value);
        }

        /// <summary>
        /// Writes the specified value.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="writer"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error occurs, or when the output stream is closed or disposed.
        /// </exception>
        public static void Write(this BinaryWriter writer, SqlGuid value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }
            
            // Writes raw bytes with no length prefix, so the reader relies on a fixed 16-byte
            // size. A SQL-null SqlGuid has no bytes to write, so a null value would break that
            // fixed size.
            writer.Write(value.ToByteArray());
        }

        /// <summary>
        /// Writes the specified value.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="writer"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error occurs, or when the output stream is closed or disposed.
        /// </exception>
        public static void Write(this BinaryWriter writer, SortTransformGuid value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // No length prefix is written; ReadSortTransformGuid always reads back exactly 16
            // bytes.
            writer.Write(value.ToByteArray());
        }

        /// <summary>
        /// Writes the specified value.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="writer"/> or <paramref name="value"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error occurs, or when the output stream is closed or disposed.
        /// </exception>
        public static void Write(this BinaryWriter writer, SqlGeometry value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if ((object)value == null)
            {
                throw new ArgumentNullException("value");
            }

            // This is the text form ReadSqlGeometry parses back; a SQL-null value has no spatial
            // reference id and is written as its text alone.
            writer.Write(value.IsNull ? value.ToString() : "SRID=" + value.STSrid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + ";" + value);
        }

        /// <summary>
        /// Writes the specified value.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">
        /// When the parameter <paramref name="writer"/> is a null reference.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// When any I/O error occurs, or when the output stream is closed or disposed.
        /// </exception>
        public static void Write(this BinaryWriter writer, SqlHierarchyId value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }
            
            // The value type is not checked for null, so a null hierarchy id is written as
            // whatever its ToString() returns.
            writer.Write(value.ToString());
        }
    }
}
