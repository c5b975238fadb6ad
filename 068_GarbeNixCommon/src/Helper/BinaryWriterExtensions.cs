namespace GarbeNix.Common.Helper
{
    using System;
    using System.Collections.Generic;
    using System.IO;

    /// <summary>
    ///   Writes commonly non-supported objects to the stream.
    /// </summary>
    public static class BinaryWriterExtensions
    {
        /// <summary>
        ///   Writes a timespan object to the stream
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="timeSpan"> The object to write. </param>
        public static void Write(this BinaryWriter writer, TimeSpan timeSpan)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Eight-byte Int64 tick count, which ReadTimeSpan reverses.
            writer.Write(timeSpan.Ticks);
        }

        /// <summary>
        ///   Writes a date time to the stream
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="value"> The object to write. </param>
        public static void Write(this BinaryWriter writer, DateTime value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Kind is not written, so a Utc value reads back with the same ticks but Kind
            // Unspecified.
            writer.Write(value.Ticks);
        }

        /// <summary>
        ///   Writes a date time offset to the stream
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="value"> The object to write. </param>
        public static void Write(this BinaryWriter writer, DateTimeOffset value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Writes the clock time, not UtcDateTime, followed by the offset; the reader rebuilds
            // the same instant from the pair. For example 10:00 +02:00 writes the ticks of 10:00,
            // then the ticks of two hours.
            writer.Write(value.DateTime);
            writer.Write(value.Offset);
        }

        /// <summary>
        ///   Writes a guid to the stream
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="value"> The object to write. </param>
        public static void Write(this BinaryWriter writer, Guid value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Exactly 16 bytes with no length prefix; ReadGuid depends on this fixed size.
            writer.Write(value.ToByteArray());
        }

        /// <summary>
        ///   Writes the nullable string.
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="value"> The value. </param>
        public static void WriteNullableString(this BinaryWriter writer, string value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // The presence flag comes first. The string follows only when present, in
            // BinaryWriter's length-prefixed form, matching ReadNullableString.
            writer.Write(value != null);

            if (value != null)
            {
                writer.Write(value);
            }
        }

        /// <summary>
        ///   Writes the nullable value.
        /// </summary>
        /// <typeparam name="T"> </typeparam>
        /// <param name="writer"> The writer. </param>
        /// <param name="nullable"> The nullable. </param>
        /// <param name="write"> </param>
        public static void Write<T>(this BinaryWriter writer, T? nullable, Action<BinaryWriter, T> write) where T : struct
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (write == null)
            {
                throw new ArgumentNullException("write");
            }

            // Same flag-then-value layout as WriteNullableString. write must emit exactly what the
            // reader's read delegate consumes.
            writer.Write(nullable.HasValue);

            if (nullable.HasValue)
            {
                write(writer, nullable.Value);
            }
        }

        /// <summary>
        ///   Writes the byte array.
        /// </summary>
        /// <param name="writer"> The writer. </param>
        /// <param name="value"> The value. </param>
        public static void WriteByteArray(this BinaryWriter writer, byte[] value)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // The Int32 prefix lets ReadByteArray size its buffer. An empty array writes only the
            // four prefix bytes.
            writer.Write(value.Length);
            writer.Write(value);
        }

        /// <summary>
        ///   Writes the list.
        /// </summary>
        /// <typeparam name="T"> </typeparam>
        /// <param name="writer"> The writer. </param>
        /// <param name="list"> The list. </param>
        /// <param name="write"> The function that writes each object to the stream. </param>
        public static void WriteList<T>(this BinaryWriter writer, IList<T> list, Action<T, BinaryWriter> write)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            if (list == null)
            {
                throw new ArgumentNullException("list");
            }

            if (write == null)
            {
                throw new ArgumentNullException("write");
            }

            // write the length of the list
            writer.Write(list.Count);
            // Elements follow the count in list order. ReadList calls its reader once per counted
            // element, so write must write each element in full.
            list.Each(item => write(item, writer));
        }
    }
}
