namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    using System;
    using System.IO;
    using System.Text;

    /// <summary>
    /// Helper class for serializing some data to a byte array.
    /// </summary>
    public static class ArraySerializer
    {
        /// <summary>
        /// Writes to a byte array.
        /// </summary>
        /// <typeparam name="T">Type of object to serialize.</typeparam>
        /// <param name="target">Object to serialize.</param>
        /// <param name="serialize">Action to write serailziation data to array.</param>
        /// <returns>Serialization data in a byte array.</returns>
        public static byte[] WriteToByteArray<T>(T target, Action<T, BinaryWriter> serialize)
        {
            if (serialize == null)
            {
                throw new ArgumentNullException("serialize");
            }

            MemoryStream memoryStream = null;
            BinaryWriter binaryWriter = null;

            try
            {
                memoryStream = new MemoryStream();
                // Keeps a reference to the stream for ToArray, which still works after the writer
                // has disposed the stream.
                var array = memoryStream;

                binaryWriter = new BinaryWriter(memoryStream, Encoding.UTF8);
                // The writer now owns the stream, so the local is cleared to stop the finally
                // block from disposing it a second time.
                memoryStream = null;

                serialize(target, binaryWriter);

                // The array is copied out before the finally block disposes the writer, and the
                // stream with it.
                return array.ToArray();
            }
            finally
            {
                if (binaryWriter != null)
                {
                    binaryWriter.Dispose();
                }

                if (memoryStream != null)
                {
                    memoryStream.Dispose();
                }
            }
        }

        /// <summary>
        /// Reads from byte array.
        /// </summary>
        /// <typeparam name="T">Type of object to deserialize.</typeparam>
        /// <param name="source">Source array to read.</param>
        /// <param name="deserialize">Action to deserialize data object.</param>
        /// <returns>Deserialized data.</returns>
        public static T ReadFromByteArray<T>(byte[] source, Func<BinaryReader, T> deserialize)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }

            if (deserialize == null)
            {
                throw new ArgumentNullException("deserialize");
            }

            MemoryStream array = null;
            BinaryReader binaryReader = null;

            try
            {
                array = new MemoryStream(source);
                binaryReader = new BinaryReader(array, Encoding.UTF8);
                // The reader owns the stream from this point; clearing the local avoids a second
                // Dispose in the finally block.
                array = null;

                // The callback must finish reading before this returns, because the reader and the
                // stream are disposed right after.
                return deserialize(binaryReader);
            }
            finally
            {
                if (binaryReader != null)
                {
                    binaryReader.Dispose();
                }

                if (array != null)
                {
                    array.Dispose();
                }
            }
        }
    }
}
