/*
 * Turns a packed byte stream back into plain bytes. It skips three leading bytes and reads a flag
 * byte. It can then DES-decrypt the rest with an IV and key stored in the stream, and can also
 * inflate the result with Deflate. Both stages write into two static MemoryStreams that every call
 * reuses, so DecodeLocked runs DecodeStream under a shared lock, and DecodeSafe decodes again
 * without the lock when the locked call raises HostProtectionException. A successful decode
 * returns a new array: either a copy of the buffer that held the last stage, or the remaining
 * input when neither stage ran.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Security;
using System.Security.Cryptography;

namespace PackageCrypto
{
    internal class PackageDecoder
    {
        #region Static Constructor

        /// <summary>
        /// Runs once before first use. The capacity fields get the sentinel values MaxValue
        /// (decrypted) and MinValue (decompressed), which DecodeStream compares against. Both
        /// buffers start empty with zero capacity and grow as data is written.
        /// </summary>
        static PackageDecoder()
        {
            decryptedBuffer = null;
            decompressedBuffer = null;

            decryptedCapacity = Int32.MaxValue;
            decompressedCapacity = Int32.MinValue;

            decryptedBuffer = new MemoryStream(0);
            decompressedBuffer = new MemoryStream(0);
            syncRoot = new object();
        }

        #endregion
        #region Static Constructor References

        /// <summary>
        /// Lock object guarding the two shared buffers; DecodeLocked is the only method that takes
        /// it.
        /// </summary>
        private static readonly object syncRoot;

        private static readonly Int32 decryptedCapacity, decompressedCapacity;
        /// <summary>
        /// Scratch buffers shared by every call and emptied with SetLength(0) at the start of each
        /// stage, so the next decode overwrites their contents.
        /// </summary>
        private static readonly MemoryStream decryptedBuffer, decompressedBuffer;


        #endregion

        #region Constructors

        public PackageDecoder()
        {
        }

        #endregion

        #region Key Derivation

        /// <summary>
        /// Reads the public key token from the assembly's display name as 8 bytes in written order,
        /// e.g. "PublicKeyToken=0123456789abcdef" gives 0x01, 0x23, ... 0xEF. Returns null when
        /// there is no token, when the token reads "null", or when parsing fails.
        /// </summary>
        private static byte[] GetPublicKeyToken(Assembly assembly)
        {
            try {
                String p = assembly.FullName;
                int x = p.IndexOf("PublicKeyToken=");
                if (x < 0) {
                    // Falls back to the lowercase spelling; other casings are not matched.
                    x = p.IndexOf("publickeytoken=");
                }
                if (x < 0) {
                    return null;
                }
                // 15 is the length of "PublicKeyToken=", so x now points at the first hex digit.
                x += 15;
                // A leading n or N means the token reads "null", as for an unsigned assembly.
                if (p[x] == 'n' || p[x] == 'N') {
                    return null;
                }
                // A token is 16 hex digits; a shorter remainder makes Substring throw, and the
                // catch turns that into null.
                String str = p.Substring(x, 16);
                long token = Int64.Parse(str, NumberStyles.HexNumber);
                // BitConverter uses the machine's byte order, so on a little-endian machine the
                // reverse puts the most significant byte first, matching the text.
                byte[] buf = BitConverter.GetBytes(token);
                Array.Reverse(buf);
                return buf;
            } catch {
            }
            return null;
        }

        #endregion

        #region Decoding

        /// <summary>
        /// Serializes decoding across threads because DecodeStream writes into the shared static
        /// buffers.
        /// </summary>
        internal static byte[] DecodeLocked(Stream input)
        {
            byte[] result;
            lock (syncRoot) {
                result = DecodeStream(97L, input);
            }
            return result;
        }

        /// <summary>
        /// Tries the locked path first; on HostProtectionException it calls DecodeStream directly,
        /// without the lock.
        /// </summary>
        internal static byte[] DecodeSafe(long reserved, Stream input)
        {
            try {
                return DecodeLocked(input);
            } catch (HostProtectionException) {
                return DecodeStream(97L, input);
            }
        }

        /// <summary>
        /// Expects three ignored bytes and one flag byte, followed by an 8-byte IV and an 8-byte
        /// key when encrypted. Reading starts at the input's current position.
        /// </summary>
        internal static byte[] DecodeStream(long reserved, Stream input)
        {
            Stream stream = input;
            MemoryStream memoryStream = null;
            // Skips three bytes without checking their values.
            for (int j = 1; j < 4; j++) {
                input.ReadByte();
            }
            ushort flags = (ushort) input.ReadByte();
            // The flag byte is stored inverted. A stored 0xF5 becomes 0xFF0A here, so bit 2
            // (decrypt) and bit 8 (inflate) are both set. A stored 0xFF, or end of stream (-1 cast
            // to 0xFFFF), sets neither.
            flags = (ushort) ~flags;
            if ((flags & 2) != 0) {
                DESCryptoServiceProvider cs = new DESCryptoServiceProvider();
                byte[] buf = new byte[8];
                input.Read(buf, 0, 8);
                cs.IV = buf;
                byte[] key = new byte[8];
                input.Read(key, 0, 8);
                // When every key byte read is zero, the key comes from the executing assembly's
                // public key token instead of the stream.
                bool flag = true;
                foreach (byte q in key) {
                    if (q != 0) {
                        flag = false;
                        break;
                    }
                }
                if (flag) {
                    key = GetPublicKeyToken(Assembly.GetExecutingAssembly());
                }
                cs.Key = key;
                if (decryptedBuffer == null) {
                    if (decryptedCapacity == Int32.MaxValue) {
                        decryptedBuffer.Capacity = (int) input.Length;
                    } else {
                        decryptedBuffer.Capacity = decryptedCapacity;
                    }
                }
                // Empties the shared buffer so output from the previous call does not precede this
                // one.
                decryptedBuffer.SetLength(0L);
                {
                    ICryptoTransform decryptor = cs.CreateDecryptor();
                    {
                        int inputBlockSize = decryptor.InputBlockSize;
                        int outputBlockSize = decryptor.OutputBlockSize;
                        {
                            byte[] outputBuffer = new byte[decryptor.OutputBlockSize];
                            {
                                byte[] buffer3 = new byte[decryptor.InputBlockSize];
                                {
                                    // This is the position just past the header, e.g. 20 when the
                                    // stream began at 0 (3 + 1 + 8 + 8).
                                    int position = (int) input.Position;
                                    {
                                        // The strict < leaves the last block, full or partial, for
                                        // TransformFinalBlock, which removes the padding. With
                                        // position 20 and length 60, the loop handles bytes 20..51
                                        // and bytes 52..59 go to the final call.
                                        while ((position + inputBlockSize) < input.Length) {
                                            input.Read(buffer3, 0, inputBlockSize);
                                            var written = decryptor.TransformBlock(buffer3, 0, inputBlockSize, outputBuffer, 0);
                                            // Writes only the count TransformBlock returns, since
                                            // a decryptor may hold back output until more input
                                            // arrives.
                                            decryptedBuffer.Write(outputBuffer, 0, written);
                                            position += inputBlockSize;
                                        }
                                        input.Read(buffer3, 0, (int) (input.Length - position));
                                        {
                                            byte[] buffer5 = decryptor.TransformFinalBlock(buffer3, 0, (int) (input.Length - position));
                                            decryptedBuffer.Write(buffer5, 0, buffer5.Length);
                                            // Makes the inflate stage read the decrypted bytes
                                            // from their start instead of the raw input.
                                            stream = decryptedBuffer;
                                            stream.Position = 0L;
                                            memoryStream = decryptedBuffer;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            {
                {
                    {
                        {
                            {
                                // Without decryption, inflation reads straight from the input,
                                // just past the flag byte.
                                if ((flags & 8) != 0) {
                                    if (decompressedBuffer == null) {
                                        if (decompressedCapacity == Int32.MinValue) {
                                            decompressedBuffer.Capacity = (int) stream.Length * 2;
                                        } else {
                                            decompressedBuffer.Capacity = decompressedCapacity;
                                        }
                                    }
                                    decompressedBuffer.SetLength(0L);
                                    DeflateStream ps = new DeflateStream(stream, CompressionMode.Decompress);
                                    int chunkSize = 1000;
                                    byte[] buffer2 = new byte[chunkSize];
                                    int read = 0;
                                    // Reads in 1000-byte chunks and stops after the first read
                                    // that returns fewer than 1000 bytes.
                                    do {
                                        read = ps.Read(buffer2, 0, chunkSize);
                                        if (read > 0) {
                                            decompressedBuffer.Write(buffer2, 0, read);
                                        }
                                    } while (read >= chunkSize);
                                    // Makes the inflated bytes, not the decrypted ones, the
                                    // result.
                                    memoryStream = decompressedBuffer;
                                }
                                if (memoryStream != null) {
                                    // ToArray copies the contents, so the returned array stays
                                    // valid after the shared buffer is reused.
                                    return memoryStream.ToArray();
                                }
                                // Neither flag is set here, so the rest of the input after the
                                // flag byte is returned unchanged.
                                byte[] buffer = new byte[input.Length - input.Position];
                                input.Read(buffer, 0, buffer.Length);
                                return buffer;
                            }
                        }
                    }
                }
            }
        }

        #endregion
    }
}
