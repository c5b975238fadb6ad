using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Text;
using JetBrains.Annotations;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// An object that provides a convenient way to store long text strings in memory while actively seeking to reduce RAM usage.
    /// </summary>
    public class CompressibleString
    {
        /// <summary>
        /// An array of bytes that represent the value of the CompressibleString.
        /// </summary>
        private readonly byte[] _bytes;

        /// <summary>
        /// Whether or not the array of bytes have been GZip compressed.
        /// </summary>
        private readonly bool _isCompressed;

        /// <summary>
        /// Initializes a new instance of the CompressibleString class.
        /// </summary>
        public CompressibleString()
        {
            // Leaving the array null makes the implicit string conversion and ToString return
            // null, and ArraySize report 0.
            _bytes = null;
        }

        /// <summary>
        /// Initializes a new instance of the CompressibleString class, optionally compressing and converting the given string to a byte array for storage.
        /// </summary>
        /// <param name="source">The string to convert and store.</param>
        private CompressibleString([CanBeNull] string source)
        {
            if (source != null)
            {
                // A null source leaves _bytes null, so converting back yields null rather than an
                // empty string.
                _bytes = CompressibleString.Compress(source, out _isCompressed);
            }
        }

        /// <summary>
        /// Initializes a new instance of the CompressibleString class from an already-processed array of bytes.
        /// </summary>
        /// <param name="compressedBytes">The array of bytes.</param>
        private CompressibleString(byte[] compressedBytes)
        {
            _bytes = compressedBytes;
            // Bytes from FromByteArray are compressed when the GZip magic bytes follow the
            // four-byte length prefix written by Compress; valid UTF-8 never holds 0x1F then 0x8B.
            _isCompressed = compressedBytes != null && compressedBytes.Length > 5
                            && compressedBytes[4] == 0x1F && compressedBytes[5] == 0x8B;
        }

        /// <summary>
        /// Gets the size, in bytes, of the internal array.
        /// </summary>
        public Int32 ArraySize
        {
            get
            {
                if (_bytes != null)
                    return _bytes.Length;
                return 0;
            }
        }

        /// <summary>
        /// Gets the stored array of bytes.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Unit test point.")]
        internal byte[] Bytes
        {
            get { return _bytes; }
        }

        public static implicit operator String(CompressibleString cs)
        {
            if (cs != null && cs._bytes != null)
                return CompressibleString.Decompress(cs._bytes, cs._isCompressed);
            return null;
        }

        public static implicit operator CompressibleString([CanBeNull] String source)
        {
            return new CompressibleString(source);
        }

        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "bytes", Justification = "Considered.")]
        public static CompressibleString FromByteArray(byte[] compressedBytes)
        {
            return new CompressibleString(compressedBytes);
        }

        public static CompressibleString FromString([CanBeNull] String source)
        {
            return new CompressibleString(source);
        }

        /// <summary>
        /// Static helper and not an override, so instance ToString still returns the type name.
        /// </summary>
        public static String ToString(CompressibleString source)
        {
            if (source != null)
            {
                if (source._bytes != null)
                {
                    return CompressibleString.Decompress(source._bytes,
                                                         source._isCompressed);
                }
            }

            return null;
        }

        [SuppressMessage("Microsoft.Usage",
                         "CA2202:Do not dispose objects multiple times",
                         Justification = "GZipStream is called with leaveOpen = true.")]
        private static byte[] Compress(String s,
                                       out bool isCompressed)
        {
            var rawBytes = Encoding.UTF8.GetBytes(s);

            // Compression is only beneficial if a certain minimum threshold is surpassed. GZip has about a 20-byte overhead, while do not get much benefit from small strings (<128 bytes).
            // Usually the code body starts around 300-500 characters, so we do not lose in usefulness of compression and we gain a LOT on the small strings.
            if (rawBytes.Length < 128)
            {
                isCompressed = false;
                return rawBytes;
            }

            // Compress the string and evaluate the returned size.
            using (var ms = new MemoryStream())
            {
                using (var zipStream = new GZipStream(ms,
                                                      CompressionMode.Compress,
                                                      true))
                {
                    zipStream.Write(rawBytes,
                                    0,
                                    rawBytes.Length);
                }

                // Compression is kept only when it saves more than the four-byte length prefix;
                // for example, 200 raw bytes that compress to 196 or more are stored raw.
                if (ms.Position >= rawBytes.Length - 4)
                {
                    // Compression was larger than the original, so toss it out and return the original string.
                    isCompressed = false;
                    return rawBytes;
                }

                // Otherwise, we are golden! Toss the compressed stuff back.
                ms.Position = 0;
                // ToArray copies the whole stream regardless of Position, so resetting Position
                // does not change what is copied.
                var compressedBytes = ms.ToArray();
                var result = new byte[compressedBytes.Length + 4];
                // ReSharper disable once PossibleNullReferenceException
                Buffer.BlockCopy(compressedBytes,
                                 0,
                                 result,
                                 4,
                                 compressedBytes.Length);
                // We store the number of raw bytes in the first four because this saves us time on the decompress-side later.
                Buffer.BlockCopy(BitConverter.GetBytes(rawBytes.Length),
                                 0,
                                 result,
                                 0,
                                 4);
                // Layout is four bytes of original UTF-8 length, in BitConverter's machine byte
                // order, followed by the GZip data.
                isCompressed = true;
                return result;
            }
        }

        [SuppressMessage("Microsoft.Usage",
                         "CA2202:Do not dispose objects multiple times",
                         Justification = "GZipStream is called with leaveOpen = true.")]
        private static String Decompress(byte[] b,
                                         bool isCompressed)
        {
            if (isCompressed)
            {
                using (var ms = new MemoryStream(b))
                {
                    // The length prefix sizes the output buffer exactly, so decompression needs no
                    // growing buffer.
                    var result = new byte[BitConverter.ToInt32(b,
                                                               0)];
                    // Skips the length prefix so GZipStream starts at the GZip header.
                    ms.Position = 4;
                    using (var zipStream = new GZipStream(ms,
                                                          CompressionMode.Decompress,
                                                          true))
                    {
                        var offset = 0;
                        int read;
                        // Read may return fewer bytes than asked, so this loops until the buffer
                        // is full or the stream ends; a short stream leaves trailing zero bytes in
                        // the result.
                        while (offset < result.Length
                               && (read = zipStream.Read(result,
                                                         offset,
                                                         result.Length - offset)) > 0)
                        {
                            offset += read;
                        }
                    }
                    return Encoding.UTF8.GetString(result);
                }
            }

            // Uncompressed storage is the plain UTF-8 bytes, with no length prefix.
            return Encoding.UTF8.GetString(b);
        }
    }
}
