namespace GarbeNix.Common.Helper
{
    using System;
    using System.IO;
    using System.IO.Compression;
    using System.Text;

    /// <summary>
    ///   Provides a wrapper for storing large strings.
    /// </summary>
    public class CompressibleString
    {
        #region Constants and Fields

        /// <summary>
        /// True: _compressedBytes holds a 4-byte BitConverter length of the UTF-8 text, then GZip
        /// data. False: it holds the plain UTF-8 bytes.
        /// </summary>
        private readonly bool _compressed;
        private readonly byte[] _compressedBytes;

        #endregion

        #region Ctors

        /// <summary>
        ///   Initializes a new instance of the <see cref="CompressibleString" /> class.
        /// </summary>
        public CompressibleString()
        {
            // Holds null, so converting back gives null and ArraySize is 0.
            this._compressedBytes = null;
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="CompressibleString" /> class.
        /// </summary>
        /// <param name="uncompressed"> The uncompressed. </param>
        private CompressibleString(string uncompressed)
        {
            // A null string stays null and leaves _compressed false.
            this._compressedBytes = uncompressed == null ? null : Compress(uncompressed, out this._compressed);
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="CompressibleString" /> class.
        /// </summary>
        /// <param name="compressedBytes"> The compressed bytes. </param>
        private CompressibleString(byte[] compressedBytes)
        {
            // The prefixed GZip layout is recognised by the GZip magic bytes after the 4-byte
            // prefix; valid UTF-8 never holds 0x1F followed by 0x8B. Text under 128 UTF-8 bytes,
            // or that GZip could not shrink, is stored plain.
            this._compressedBytes = compressedBytes;
            this._compressed = compressedBytes != null && compressedBytes.Length > 5
                && compressedBytes[4] == 0x1F && compressedBytes[5] == 0x8B;
        }

        #endregion

        #region Properties

        /// <summary>
        ///   Gets the size of the array.
        /// </summary>
        /// <value> The size of the array. </value>
        public int ArraySize
        {
            // Size as stored, including the 4-byte prefix when compressed.
            get
            {
                if (this._compressedBytes != null)
                {
                    return this._compressedBytes.Length;
                }

                return 0;
            }
        }

        #endregion

        #region Operators

        /// <summary>
        ///   Performs an implicit conversion from <see cref="System.String" /> to <see cref="CompressibleString" />.
        /// </summary>
        /// <param name="source"> The source. </param>
        /// <returns> The result of the conversion. </returns>
        public static implicit operator CompressibleString(string source)
        {
            return new CompressibleString(source);
        }

        /// <summary>
        ///   Performs an implicit conversion from <see cref="CompressibleString" /> to <see cref="System.String" />.
        /// </summary>
        /// <param name="cs"> The cs. </param>
        /// <returns> The result of the conversion. </returns>
        public static implicit operator string(CompressibleString cs)
        {
            // A null wrapper and a wrapper around null both convert to null.
            if (cs != null && cs._compressedBytes != null)
            {
                return Decompress(cs._compressedBytes, cs._compressed);
            }

            return null;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the stored array itself, in whichever form _compressed indicates.
        /// </summary>
        internal byte[] GetBytes()
        {
            return this._compressedBytes;
        }

        /// <summary>
        ///   Creates the CompressibleString from a byte array.
        /// </summary>
        /// <param name="compressedBytes"> The input array. </param>
        /// <returns> </returns>
        public static CompressibleString FromByteArray(byte[] compressedBytes)
        {
            return new CompressibleString(compressedBytes);
        }

        /// <summary>
        ///   Convert a string to a compressible string.
        /// </summary>
        /// <param name="source"> The source. </param>
        /// <returns> </returns>
        public static CompressibleString FromString(string source)
        {
            return new CompressibleString(source);
        }

        /// <summary>
        ///   Creates a string from a compressible representation of a string.
        /// </summary>
        /// <param name="source"> The source. </param>
        /// <returns> </returns>
        public static string ToString(CompressibleString source)
        {
            if (source != null && source._compressedBytes != null)
            {
                return Decompress(source._compressedBytes, source._compressed);
            }

            return null;
        }

        /// <summary>
        ///   Compresses the specified uncompressed.
        /// </summary>
        /// <param name="uncompressed"> The uncompressed. </param>
        /// <returns> </returns>
        /// <exception cref="ArgumentNullException"> The parameter is null. </exception>
        private static byte[] Compress(string uncompressed, out bool compressed)
        {
            // use 128 as the cutoff point where compression of the data is warranted
            byte[] buffer = Encoding.UTF8.GetBytes(uncompressed);
            // The cutoff counts UTF-8 bytes, not characters. For example, 50 three-byte characters
            // make 150 bytes and go on to compression.
            if (buffer.Length < 128)
            {
                compressed = false;
                return buffer;
            }

            // compress the givne string and store it in a byte array
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // compress the data
                using (GZipStream zipStream = new GZipStream(memoryStream, CompressionMode.Compress, true))
                {
                    // The using block must end first: disposing the GZipStream writes its final
                    // block, and leaveOpen keeps memoryStream readable afterwards.
                    zipStream.Write(buffer, 0, buffer.Length);
                }

                // check to see if compression helped
                if (memoryStream.Position >= buffer.Length - 4)
                {
                    // The GZip output plus the 4-byte prefix would not be smaller than the plain
                    // text. For example, 200 bytes stay plain unless GZip yields 195 bytes or
                    // fewer.
                    compressed = false;
                    return buffer;
                }

                // if it did, then put the actual compressed data in the output
                memoryStream.Position = 0;

                byte[] compressedBuffer = memoryStream.ToArray();
                byte[] outputBytes = new byte[compressedBuffer.Length + 4];

                Buffer.BlockCopy(compressedBuffer, 0, outputBytes, 4, compressedBuffer.Length);
                // Bytes 0-3 hold the uncompressed length in machine byte order. For example, 1000
                // bytes compressing to 300 give a 304-byte array.
                Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, outputBytes, 0, 4);

                compressed = true;
                return outputBytes;
            }
        }

        /// <summary>
        ///   Decompresses the specified compressed bytes.
        /// </summary>
        /// <param name="compressedBytes"> The compressed bytes. </param>
        /// <param name="isCompressed"> if set to <c>true</c> [is compressed]. </param>
        /// <returns> </returns>
        /// <exception cref="ArgumentNullException"> The parameter is null. </exception>
        private static string Decompress(byte[] compressedBytes, bool isCompressed)
        {
            if (isCompressed)
            {
                // decompress array and create a string from the data
                using (MemoryStream memoryStream = new MemoryStream(compressedBytes))
                {
                    // The prefix gives the exact decoded size. Position 4 skips the prefix before
                    // GZip starts reading.
                    byte[] buffer = new byte[BitConverter.ToInt32(compressedBytes, 0)];
                    memoryStream.Position = 4;
                    using (GZipStream zipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
                    {
                        int offset = 0;
                        int read;
                        // GZipStream.Read may return fewer bytes than requested, so reading
                        // repeats until the buffer is full or the stream ends.
                        while (offset < buffer.Length && (read = zipStream.Read(buffer, offset, buffer.Length - offset)) > 0)
                        {
                            offset += read;
                        }
                    }

                    return Encoding.UTF8.GetString(buffer);
                }
            }

            return Encoding.UTF8.GetString(compressedBytes);
        }

        #endregion
    }
}
