/*
 * Reads a small header from a stream, then optionally DES-decrypts and optionally inflates the
 * remaining bytes, as chosen by bits in a flag byte, and returns the result as a byte array.
 * Callers enter through Decrypt, which holds a static lock and delegates to Decrypt20050830. That
 * method writes into the two static MemoryStreams, so they are shared state reused across calls,
 * and the lock is what keeps two locked callers from writing into them at once. When neither flag
 * bit is set, the bytes after the header are returned unchanged.
 */
using System;
using System.IO;
using System.Text;
using System.Security;
using System.Security.Cryptography;
using System.Threading;

namespace A
{
    internal class Decryptor
    {
        /// <summary>
        /// Lock object taken by Decrypt(Stream) around each call to Decrypt20050830, because that
        /// method writes into the shared static streams below.
        /// </summary>
        static private readonly object syncObject = new object();
        static private int maxAllowedBufferSize = Int32.MaxValue;
        static private int minAllowedBufferSize = Int32.MinValue;
        /// <summary>
        /// Holds DES output when the decrypt bit is set; created empty by the static constructor
        /// and rewound to position 0 on each use.
        /// </summary>
        static private MemoryStream decryptedStream = null;
        /// <summary>
        /// Holds inflated output when the deflate bit is set; like decryptedStream, it is created
        /// once and reused by every call.
        /// </summary>
        static private MemoryStream inflatedStream = null;

        /// <summary>
        /// Creates both shared streams with zero initial capacity; MemoryStream grows them as bytes
        /// are written.
        /// </summary>
        static Decryptor()
        {
            decryptedStream = new MemoryStream(0);
            inflatedStream = new MemoryStream(0);

            syncObject = new Object();
        }

        /// <summary>
        /// Returns the part of the assembly's full display name before the first comma, i.e. the
        /// simple name; with no comma the whole name is returned.
        /// </summary>
        static private string GetAssemblyName(System.Reflection.Assembly assem)
        {
            string name = assem.FullName;
            int i = name.IndexOf(',');
            if (i >= 0)
            {
                name = name.Substring(0, i);
            }

            return name;
        }

        /// <summary>
        /// Extracts the 8-byte public key token from the assembly's display name, or returns null
        /// when there is no token, the token text starts with n/N, or any parsing step throws. The
        /// 16 hex characters are parsed into an Int64; BitConverter gives its bytes in machine
        /// order and Array.Reverse flips them, so on a little-endian machine the bytes come out in
        /// the order written in the name.
        /// </summary>
        static private byte[] GetPublicKeyTokenFromAssembly(System.Reflection.Assembly assem)
        {
            try
            {
                string n = assem.FullName;
                int tokenStart = n.IndexOf("PublicKeyToken=");
                if (tokenStart < 0)
                {
                    tokenStart = n.IndexOf("publickeytoken=");
                }

                if (tokenStart < 0)
                {
                    return null;
                }

                tokenStart += ("PublicKeyToken=").Length;
                // A token written as "null" begins with n or N, so no key bytes can be parsed from
                // it.
                if ((n[tokenStart] == 'n') || (n[tokenStart] == 'N'))
                {
                    return null;
                }

                string token = n.Substring(tokenStart, 16);

                Int64 tokenAsInt = Int64.Parse(token, System.Globalization.NumberStyles.HexNumber);
                byte[] tokenAsBytes = BitConverter.GetBytes(tokenAsInt);

                Array.Reverse(tokenAsBytes);

                return tokenAsBytes;
            }
            catch 
            {                
            }

            return null;
        }

        /// <summary>
        /// Serializes access through Monitor on syncObject, so only one locked caller at a time
        /// writes into the shared decryptedStream and inflatedStream; the lock is released in
        /// finally even when decryption throws.
        /// </summary>
        static internal byte[] Decrypt(Stream encryptedStream)
        {
            byte[] rtValue;
            object lockOn;

            Monitor.Enter(lockOn = Decryptor.syncObject);
            try
            {
                rtValue = Decrypt20050830(97L, encryptedStream);
            }
            finally
            {
                Monitor.Exit(lockOn);
            }

            return rtValue;
        }

        /// <summary>
        /// Tries the locked path first; if that raises HostProtectionException, it calls
        /// Decrypt20050830 directly without taking the lock.
        /// </summary>
        static internal byte[] Decrypt(long unused, Stream encryptedStream)
        {
            try
            {
                return Decrypt(encryptedStream);
            }
            catch (HostProtectionException)
            {
                return Decrypt20050830(97L, encryptedStream);
            }
        }

        /// <summary>
        /// Stream layout: three skipped bytes, then one flag byte whose bitwise complement selects
        /// the steps. If bit 0x02 is set, an 8-byte IV and an 8-byte key follow, then DES
        /// ciphertext. If bit 0x08 is set, the current data is inflated. Example: a flag byte of
        /// 0xF5 complements to 0x0A, which has both bits, so the data is decrypted and then
        /// inflated. At end of stream ReadByte gives -1, and (ushort)-1 complemented is 0, so
        /// neither step runs.
        /// </summary>
        static internal byte[] Decrypt20050830(long unused, Stream encryptedStream)
        {

            Stream outputStream = encryptedStream;
            MemoryStream rtValue = null;

            // The loop runs with count 1, 2 and 3, so exactly three header bytes are read and
            // discarded before the flag byte.
            int count = 1;
            while (count < (3+1))
            {
                encryptedStream.ReadByte();
                count++;
            }
            ushort bits = (ushort)encryptedStream.ReadByte();
            bits = (ushort)~bits;

            if ((bits & 0x02) != 0)
            {
                DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();

                // Get IV:
                byte[] IV = new byte[8];
                encryptedStream.Read(IV, 0, 8);
                cryptoProvider.IV = IV;

                // Get key:
                byte[] key = new byte[8];
                encryptedStream.Read(key, 0, 8);

                bool keyIsNull = true;
                foreach (byte x in key)
                {
                    if (x != (byte) 0)
                    {
                        keyIsNull = false;
                        break;
                    }
                }
                // When all eight key bytes are zero, the key is taken from the executing
                // assembly's public key token instead.
                if (keyIsNull)
                {
                    key = GetPublicKeyTokenFromAssembly(System.Reflection.Assembly.GetExecutingAssembly());
                }

                cryptoProvider.Key = key;

                // Decrypt stream
                if (decryptedStream == null)
                {
                    if (maxAllowedBufferSize == Int32.MaxValue)
                    {                        
                        decryptedStream.Capacity = (int)encryptedStream.Length;
                    }
                    else
                    {
                        decryptedStream.Capacity = maxAllowedBufferSize;
                    }
                }            

                decryptedStream.Position = 0;

                {
                    ICryptoTransform transform = cryptoProvider.CreateDecryptor();
                    {
                        int inputBlockSize = transform.InputBlockSize;
                        
                        int outputBlockSize = transform.OutputBlockSize;

                        byte[] outputBytes = new byte[transform.OutputBlockSize];
                        
                        byte[] inputBytes = new byte[transform.InputBlockSize];

                        {
                            // Every block except the last goes through TransformBlock, and the
                            // final remainder goes through TransformFinalBlock so padding is
                            // handled. Example: length 44 with 20 header bytes read leaves
                            // fullFinal at 20; blocks at 20 and 28 pass the test (28 < 44, 36 <
                            // 44), 44 < 44 fails, and the last 8 bytes go to TransformFinalBlock.
                            int fullFinal = (int)encryptedStream.Position;
                            while (fullFinal + inputBlockSize < encryptedStream.Length)
                            {
                                encryptedStream.Read(inputBytes, 0, inputBlockSize);
                                
                                int num = transform.TransformBlock(inputBytes, 0, inputBlockSize, outputBytes, 0);

                                decryptedStream.Write(outputBytes, 0, num);

                                fullFinal += inputBlockSize;
                            }
                            encryptedStream.Read(inputBytes, 0, (int) (encryptedStream.Length - fullFinal));
                            {
                                byte[] temp = transform.TransformFinalBlock(inputBytes, 0, (int) (encryptedStream.Length - fullFinal));
                                decryptedStream.Write(temp, 0, temp.Length);
                                // Later steps read from outputStream, so pointing it at the
                                // rewound decrypted data lets the inflate step consume plaintext
                                // instead of the original stream.
                                outputStream = decryptedStream;
                                outputStream.Position = 0;
                                rtValue = decryptedStream;
                            }
                        }
                    }
                }
            }
            // Inflate

            {
                
                {
                    {                        
                        {
                            if ((bits & 0x08) != 0)
                            {
                                if (inflatedStream == null)
                                {
                                    if (minAllowedBufferSize == Int32.MinValue)
                                    {
                                        inflatedStream.Capacity = ((int)(outputStream.Length)) * 2;
                                    }
                                    else
                                    {
                                        inflatedStream.Capacity = (int)minAllowedBufferSize;
                                    }
                                }

                                inflatedStream.Position = 0;

                                {
                                    

                                    // Inflates from outputStream, which is the decrypted data if
                                    // the 0x02 step ran and otherwise the original stream
                                    // positioned just after the flag byte.
                                    System.IO.Compression.DeflateStream d = new System.IO.Compression.DeflateStream(
                                                                                    outputStream,
                                                                                    System.IO.Compression.CompressionMode.Decompress);

                                    int bufferSize = 1000;
                                    int bytesRead;
                                    byte[] b = new byte[bufferSize];

                                    do
                                    {
                                        bytesRead = d.Read(b, 0, bufferSize);
                                        if (bytesRead > 0)
                                        {
                                            inflatedStream.Write(b, 0, bytesRead);
                                        }
                                    } while (bytesRead >= bufferSize);

                                    rtValue = inflatedStream;
                                }
                            }

                            // rtValue is non-null only when one of the two steps ran; otherwise
                            // the unread remainder of the input is copied out as it is.
                            if (rtValue != null)
                            {
                                return rtValue.ToArray();
                            }
                            else
                            {
                                byte[] data = new byte[encryptedStream.Length - encryptedStream.Position];
                                
                                encryptedStream.Read(data, 0, data.Length);

                                return data;
                            }
                        }

                    }
                }
            }
        }
    }
}
