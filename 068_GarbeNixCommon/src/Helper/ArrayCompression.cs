namespace GarbeNix.Common.Helper
{
    using System;
    using System.IO;
    using System.IO.Compression;

    /// <summary>
    ///   Provides functions to compress arrays into smaller arrays
    /// </summary>
    public static class ArrayCompression
    {
        /// <summary>
        ///   Compresses the array into a Base64 string.
        /// </summary>
        /// <param name="array"> The array to be compressed. </param>
        /// <returns> A Base64 encoded string. </returns>
        public static string CompressToBase64String(byte[] array)
        {
            var compressedBytes = CompressToByteArray(array);

            if (compressedBytes == null)
            {
                return null;
            }

            return Convert.ToBase64String(compressedBytes);
        }

        /// <summary>
        ///   Decompresses a base64 encoded string.
        /// </summary>
        /// <param name="encodedContent"> The encoded content. </param>
        /// <returns> An array of bytes that represent the initial uncompressed byte array. </returns>
        public static byte[] DecompressFromBase64String(string encodedContent)
        {
            // A null string throws. An empty string decodes to zero bytes and returns null rather
            // than an empty array.
            byte[] compressedBytes = Convert.FromBase64String(encodedContent);

            if (compressedBytes.Length >= 1)
            {
                return Decompress(compressedBytes);
            }

            return null;
        }

        /// <summary>
        /// Layout inside the GZip data is an Int32 length followed by the bytes; Decompress uses
        /// the length to know how many bytes to take. A null array throws at bytes.Length.
        /// </summary>
        private static byte[] CompressToByteArray(byte[] bytes)
        {
            using (var memoryStream = new MemoryStream())
            {
                // leaveOpen keeps memoryStream usable after this block. Disposing the writer and
                // gzip stream flushes the final GZip block, so ToArray must come after the block
                // closes.
                using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Compress, true))
                using (var bw = new BinaryWriter(gzipStream))
                {
                    bw.Write(bytes.Length);
                    bw.Write(bytes);
                }

                return memoryStream.ToArray();
            }
        }

        private static byte[] Decompress(byte[] compressedBytes)
        {
            using (var memoryStream = new MemoryStream(compressedBytes))
            using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
            using (var br = new BinaryReader(gzipStream))
            {
                var length = br.ReadInt32();
                return br.ReadBytes(length);
            }
        }
    }
}
