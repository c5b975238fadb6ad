namespace AssemblyLoading
{
    using System;
    using System.Globalization;
    using System.IO;
    using System.IO.Compression;
    using System.Reflection;
    using System.Security;
    using System.Security.Cryptography;

    /// <summary>
    /// Handles the decryption and decompression of embedded resource streams.
    /// </summary>
    internal class ResourceDecryptor
    {
        #region Constants

        /// <summary>
        /// The flag has encryption.
        /// </summary>
        private const int HasEncryptionFlag = 0x02;

        /// <summary>
        /// The flag has compression.
        /// </summary>
        private const int HasCompressionFlag = 0x08;

        /// <summary>
        /// The key header index.
        /// </summary>
        private const int KeyHeaderIndex = 4;

        #endregion
        #region Fields

        /// <summary>
        /// Buffer size for the initialization vector.
        /// </summary>
        private const int initializationVectorSize = 8;

        /// <summary>
        /// The maximum buffer size.
        /// </summary>
        private static int maximumBufferSize = int.MaxValue;

        /// <summary>
        /// The minimum buffer size.
        /// </summary>
        private static int minimumBufferSize = int.MinValue;

        /// <summary>
        /// The initialization buffer.
        /// </summary>
        private static MemoryStream initializationBuffer = null;

        /// <summary>
        /// The decompression buffer.
        /// </summary>
        private static MemoryStream decompressionBuffer = null;

        /// <summary>
        /// The lockable objet.
        /// </summary>
        private static object lockableObjet = null;

        #endregion
        #region Constructors

        /// <summary>
        /// Initializes static members of the ResourceDecryptor type.
        /// </summary>
        static ResourceDecryptor()
        {
            // Both buffers are static and reused by every decode. Each call clears and overwrites
            // them, which is why decoding goes through a shared lock.
            ResourceDecryptor.initializationBuffer = new MemoryStream(0);
            ResourceDecryptor.decompressionBuffer = new MemoryStream(0);

            // This is the single lock guarding the static buffers.
            ResourceDecryptor.lockableObjet = new object();
        }
        #endregion
        #region Internals

        /// <summary>
        /// Gets the public key token for the provided assembly
        /// </summary>
        /// <param name="assembly">
        /// The assembly.
        /// </param>
        /// <returns>
        /// The public key token.
        /// </returns>
        private static byte[] GetPublicKeyToken(Assembly assembly)
        {
            try
            {
                // The token is taken from the display name: the 16 hex digits after
                // "PublicKeyToken=", which is 15 characters long.
                string fn = assembly.FullName;
                int kidx = fn.IndexOf("PublicKeyToken=");
                if (kidx < 0)
                {
                    kidx = fn.IndexOf("publickeytoken=");
                }

                if (kidx < 0)
                {
                    return null;
                }

                // A value starting with n or N is the "null" token of an unsigned assembly, which
                // has no key bytes.
                if (fn[kidx + 15] == 'n' || fn[kidx + 15] == 'N')
                {
                    return null;
                }

                // Example: digits 0123456789abcdef give bytes 01 23 45 67 89 AB CD EF. The reverse
                // turns BitConverter's little-endian order back into text order on little-endian
                // hosts.
                string key = fn.Substring(kidx + 15, 16);
                long tokLong = long.Parse(key, NumberStyles.HexNumber);
                byte[] keyBytes = BitConverter.GetBytes(tokLong);
                Array.Reverse(keyBytes);
                return keyBytes;
            }
            catch
            {
                // ignore the failure
            }

            // Reached only after a parse or index failure, so callers receive null rather than an
            // exception.
            return null;
        }

        /// <summary>
        /// Reads the resource stream while holding the lock.
        /// </summary>
        /// <param name="compressedStream">
        /// The compressed stream.
        /// </param>
        /// <returns>
        /// The decoded stream as a byte array.
        /// </returns>
        internal static byte[] ReadResourceLocked(Stream compressedStream)
        {
            byte[] returnValue;
            lock (ResourceDecryptor.lockableObjet)
            {
                returnValue = ResourceDecryptor.DecodeResource(97, compressedStream);
            }

            return returnValue;
        }

        /// <summary>
        /// Reads the resource stream.
        /// </summary>
        /// <param name="numberOfBytesToRead">
        /// The number of bytes to read.
        /// </param>
        /// <param name="compressedStream">
        /// The compressed stream.
        /// </param>
        /// <returns>
        /// The decoded stream as a byte array.
        /// </returns>
        internal static byte[] ReadResource(long numberOfBytesToRead, Stream compressedStream)
        {
            // The locked path is tried first so the shared buffers serve one caller at a time.
            try
            {
                return ResourceDecryptor.ReadResourceLocked(compressedStream);
            }
            catch (HostProtectionException)
            {
                // The host does not allow synchronization, so decode without the lock.
                return ResourceDecryptor.DecodeResource(97, compressedStream);
            }
        }

        /// <summary>
        /// Decrypts and decompresses the stream.
        /// </summary>
        /// <param name="numberOfBytesToRead">
        /// The number of bytes to read.
        /// </param>
        /// <param name="compressedStream">
        /// The compressed stream.
        /// </param>
        /// <returns>
        /// The decoded stream as a byte array.
        /// </returns>
        internal static byte[] DecodeResource(long numberOfBytesToRead, Stream compressedStream)
        {
            // This is returned unchanged when neither flag is set.
            Stream returnStream = compressedStream;

            MemoryStream decompressionStream = null;

            // The loop starts at 1, so three bytes are skipped and the header is the fourth byte.
            for (int i = 1; i < KeyHeaderIndex; ++i)
            {
                // Skip the bytes that precede the key header.
                compressedStream.ReadByte();
            }

            ushort keyHeader = (ushort)compressedStream.ReadByte();
            // The header is stored inverted. Example: a stored 0xF5 becomes 0xFF0A, which has both
            // 0x02 (encryption) and 0x08 (compression) set.
            keyHeader = (ushort)~keyHeader;
            if ((keyHeader & HasEncryptionFlag) != 0)
            {
                // Attempts to decrypt the stream.
                DESCryptoServiceProvider algo = new DESCryptoServiceProvider();

                // Read the initialization vector.
                byte[] iv = new byte[initializationVectorSize];
                // The layout after the header is 8 IV bytes, then 8 key bytes, then ciphertext to
                // the end of the stream.
                compressedStream.Read(iv, 0, iv.Length);
                algo.IV = iv;

                // Read the key.
                byte[] key = new byte[initializationVectorSize];
                compressedStream.Read(key, 0, key.Length);

                // Scan the key bytes.
                bool emptyKey = true;
                foreach (byte b in key)
                {
                    if (b != (byte)0)
                    {
                        emptyKey = false;
                        break;
                    }
                }

                // When every stored key byte is zero, the key comes from this assembly's 8-byte
                // public key token instead.
                if (emptyKey)
                {
                    key = GetPublicKeyToken(Assembly.GetExecutingAssembly());
                }

                algo.Key = key;

                // Prepare the decryption buffer.
                if (initializationBuffer == null)
                {
                    if (maximumBufferSize == int.MaxValue)
                    {
                        initializationBuffer.Capacity = (int)compressedStream.Length;
                    }
                    else
                    {
                        initializationBuffer.Capacity = maximumBufferSize;
                    }
                }

                // Data from the previous call is cleared so the output starts at offset 0.
                initializationBuffer.SetLength(0);
                initializationBuffer.Position = 0;

                ICryptoTransform decryptor = algo.CreateDecryptor();
                {
                    int inputBlockSize = decryptor.InputBlockSize;
#pragma warning disable 219
                    int outputBlockSize = decryptor.OutputBlockSize;
#pragma warning restore 219

                    byte[] finalBlock = new byte[decryptor.OutputBlockSize];
                    byte[] current = new byte[decryptor.InputBlockSize];

                    // The loop runs while more than one block remains. The last block, full or
                    // partial, goes to TransformFinalBlock, which removes padding. Example: 8-byte
                    // blocks with 24 bytes left give two TransformBlock calls and a final 8 bytes.
                    int originalPosition = (int)compressedStream.Position;
                    while (originalPosition + inputBlockSize < compressedStream.Length)
                    {
                        compressedStream.Read(current, 0, inputBlockSize);
                        // TransformBlock can return fewer bytes than it consumed, since decryption
                        // holds back a block for padding, so only outputBytes are written.
                        int outputBytes = decryptor.TransformBlock(current, 0, inputBlockSize, finalBlock, 0);
                        initializationBuffer.Write(finalBlock, 0, outputBytes);

                        originalPosition += inputBlockSize;
                    }

                    compressedStream.Read(current, 0, (int)(compressedStream.Length - originalPosition));
                    byte[] lastBytes = decryptor.TransformFinalBlock(current, 0, (int)(compressedStream.Length - originalPosition));
                    initializationBuffer.Write(lastBytes, 0, lastBytes.Length);
                    // The stream is rewound so decompression reads the decrypted data from the
                    // start.
                    returnStream = initializationBuffer;
                    returnStream.Position = 0;
                    decompressionStream = initializationBuffer;
                }
            }

            // When both flags are set, decompression runs on the decrypted bytes. Otherwise it
            // runs on the stream just after the header.
            if ((keyHeader & HasCompressionFlag) != 0)
            {
                if (decompressionBuffer == null)
                {
                    if (minimumBufferSize == int.MinValue)
                    {
                        decompressionBuffer.Capacity = (int)returnStream.Length * 2;
                    }
                    else
                    {
                        decompressionBuffer.Capacity = minimumBufferSize;
                    }
                }

                // The result of the previous call is cleared.
                decompressionBuffer.SetLength(0);
                decompressionBuffer.Position = 0;

                // DeflateStream expects raw deflate data with no zlib or gzip header.
                DeflateStream dos = new DeflateStream(returnStream, CompressionMode.Decompress);

                // Output is copied in 1000-byte chunks until a read returns less than a full
                // chunk.
                int bufferLength = 1000;
                byte[] bytes = new byte[bufferLength];

                int bytesRead;
                do
                {
                    bytesRead = dos.Read(bytes, 0, bufferLength);
                    if (bytesRead > 0)
                    {
                        decompressionBuffer.Write(bytes, 0, bytesRead);
                    }
                }
                while (bytesRead >= bufferLength);
                decompressionStream = decompressionBuffer;
            }

            // ToArray copies only the written length, not the buffer's capacity, so callers get
            // their own array.
            if (decompressionStream != null)
            {
                return decompressionStream.ToArray();
            }

            // With neither flag set, the remaining bytes after the header are returned as they
            // are.
            byte[] buffer = new byte[compressedStream.Length - compressedStream.Position];
            compressedStream.Read(buffer, 0, buffer.Length);
            return buffer;
        }

        #endregion
    }
}
