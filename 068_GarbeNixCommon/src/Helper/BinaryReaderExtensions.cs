namespace GarbeNix.Common.Helper
{
    using System;
    using System.Collections.Generic;
    using System.IO;

    /// <summary>
    ///   Provides various methods for reading data into objects not commonly supported in Binary format.
    /// </summary>
    public static class BinaryReaderExtensions
    {
        /// <summary>
        ///   Reads a timespan from a stream
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <returns> </returns>
        public static TimeSpan ReadTimeSpan(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Reads the 8-byte tick count written by BinaryWriterExtensions.Write(TimeSpan).
            return new TimeSpan(reader.ReadInt64());
        }

        /// <summary>
        ///   Reads the date time.
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <returns> </returns>
        public static DateTime ReadDateTime(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Only ticks are stored, so the result's Kind is always Unspecified, whatever it was
            // when written.
            return new DateTime(reader.ReadInt64());
        }

        /// <summary>
        ///   Reads the date time.
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <returns> </returns>
        public static DateTimeOffset ReadDateTimeOffset(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Order must match the writer: clock-time ticks first, then offset ticks. The
            // DateTimeOffset constructor throws if the offset is not whole minutes within 14
            // hours.
            var dateTime = reader.ReadDateTime();
            var offset = reader.ReadTimeSpan();

            return new DateTimeOffset(dateTime, offset);
        }

        public static Guid ReadGuid(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Reads exactly 16 bytes with no prefix. Near the end of the stream ReadBytes returns
            // fewer, and the Guid constructor then throws ArgumentException.
            return new Guid(reader.ReadBytes(16));
        }

        /// <summary>
        ///   Reads the nullable string.
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <returns> </returns>
        public static string ReadNullableString(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // A false flag means null, and no string follows it in the stream.
            if (!reader.ReadBoolean())
            {
                return null;
            }

            return reader.ReadString();
        }

        /// <summary>
        ///   Reads the nullable object.
        /// </summary>
        /// <typeparam name="T"> </typeparam>
        /// <param name="reader"> The reader. </param>
        /// <param name="read"> </param>
        /// <returns> </returns>
        public static T? ReadNullable<T>(this BinaryReader reader, Func<BinaryReader, T> read) where T : struct
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // read is called only when the presence flag is true.
            if (reader.ReadBoolean())
            {
                return read(reader);
            }

            return null;
        }

        /// <summary>
        ///   Reads the byte array.
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <returns> </returns>
        public static byte[] ReadByteArray(this BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Int32 length prefix, then the bytes. A negative length throws OverflowException when
            // the array is allocated.
            var length = reader.ReadInt32();
            var output = new byte[length];
            var offset = 0;
            while (offset < length)
            {
                var count = reader.Read(output, offset, length - offset);
                if (count == 0)
                {
                    throw new EndOfStreamException();
                }

                offset += count;
            }

            return output;
        }

        /// <summary>
        ///   Reads the list of objects from the stream. The read function deserializes the list. 
        /// </summary>
        /// <typeparam name="T"> </typeparam>
        /// <param name="reader"> The reader. </param>
        /// <param name="read"> </param>
        /// <returns> </returns>
        public static IList<T> ReadList<T>(this BinaryReader reader, Func<BinaryReader, T> read)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            if (read == null)
            {
                throw new ArgumentNullException("read");
            }

            // Count prefix, then read is called once per element in order. A negative count makes
            // the List constructor throw ArgumentOutOfRangeException.
            var length = reader.ReadInt32();
            var output = new List<T>(length);
            for (var x = 0; x < length; x++)
            {
                output.Add(read(reader));
            }

            return output;
        }
    }
}
