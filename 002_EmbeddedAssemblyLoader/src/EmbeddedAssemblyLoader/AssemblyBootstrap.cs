using System;
using System.Reflection;
using System.Resources;
using System.Security;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.IO.Compression;
using System.Threading;

namespace EmbeddedAssemblyLoader {
    internal class AssemblyBootstrap {
        /// <summary>
        /// Both handlers are hooked up before Assembly.Load, so the load below can be satisfied by
        /// OnAssemblyResolve from the embedded resource.
        /// </summary>
        static AssemblyBootstrap() {
            AppDomain.CurrentDomain.ResourceResolve += new ResolveEventHandler(OnResourceResolve);
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(OnAssemblyResolve);
            Assembly assembly = Assembly.GetExecutingAssembly();
            String name = GetEmbeddedResourceName(assembly);
            embeddedAssembly = Assembly.Load(name);
        }
        private static readonly Assembly embeddedAssembly;
        /// <summary>
        /// Empty on purpose: calling it forces the static constructor to run.
        /// </summary>
        internal static void Initialize() { }
        private static Assembly OnAssemblyResolve(Object sender, ResolveEventArgs args) {
            Assembly assembly = Assembly.GetExecutingAssembly();
            String name = GetEmbeddedResourceName(assembly);
            // Matched by prefix on the requested name, which for an assembly named "Tool" is
            // "Tool&".
            if (args.Name.StartsWith(name)) {
                Stream stream = assembly.GetManifestResourceStream(name);
                byte[] data = ResourceDecryptor.ReadResource(97, stream);
                return Assembly.Load(data);
            }
            return null;
        }
        private static String GetEmbeddedResourceName(Assembly assembly) {
            String name = assembly.FullName;
            int index = name.IndexOf(',');
            if (index >= 0)
                name = name.Substring(0, index);
            return name + '&';
        }
        private static Assembly OnResourceResolve(Object sender, ResolveEventArgs args) {
            // Returns null when no embedded assembly was loaded.
            if (embeddedAssembly == null) return embeddedAssembly;
            String[] names = embeddedAssembly.GetManifestResourceNames();
            foreach (String name in names) {
                if (name == args.Name) return embeddedAssembly;
            }
            return null;
        }
    }
}
namespace EmbeddedAssemblyLoader {
    internal class ResourceDecryptor {
        private static readonly Object syncRoot;
        private static readonly MemoryStream decryptedStream;
        private static readonly MemoryStream inflatedStream;
        private static readonly int decryptedCapacity;
        private static readonly int inflatedCapacity;
        private static readonly byte keyByte;
        static ResourceDecryptor() {
            decryptedStream = null;
            inflatedStream = null;
            decryptedCapacity = Int32.MaxValue;
            inflatedCapacity = Int32.MinValue;
            decryptedStream = new MemoryStream(0);
            inflatedStream = new MemoryStream(0);
            syncRoot = new Object();
        }
        private static String GetSimpleName(Assembly assembly) {
            String name = assembly.FullName;
            int index = name.IndexOf(',');
            if (index >= 0)
                name = name.Substring(0, index);
            return name;
        }
        private static byte[] GetPublicKeyToken(Assembly assembly) {
            try {
                String name = assembly.FullName;
                int index = name.IndexOf("PublicKeyToken=");
                if (index < 0) index = name.IndexOf("publickeytoken=");
                if (index < 0) return null;
                // 15 is the length of "PublicKeyToken=", so index now points at the token's first
                // character.
                index += 15;
                // A token of "null" means the assembly is unsigned, so there is no token to
                // return.
                if (name[index] == 'n' || name[index] == 'N')
                    return null;
                // The 16 hex characters are parsed as one 64-bit value; reversing the
                // little-endian bytes restores the token's written order as 8 bytes.
                String token = name.Substring(index, 16);
                long lvalue = Int64.Parse(token, NumberStyles.HexNumber);
                byte[] data = BitConverter.GetBytes(lvalue);
                Array.Reverse(data);
                return data;
            } catch { }
            return null;
        }
        internal static byte[] ReadResourceSynchronized(Stream stream) {
            byte[] result;
            Object lockObject;
            // A single lock serializes decoding, because the decrypt and inflate buffers are
            // static and shared.
            Monitor.Enter(lockObject = syncRoot);
            try {
            result = DecodeResource(97, stream);
            } finally { Monitor.Exit(lockObject); }
            return result;
        }
        internal static byte[] ReadResource(long key, Stream stream) {
            try {
                return ReadResourceSynchronized(stream);
            } catch (HostProtectionException) {
                // Where the host forbids the monitor, decoding runs without the lock.
                return DecodeResource(97, stream);
            }
        }
        internal static byte[] DecodeResource(long key, Stream stream) {
            Stream resPositionStream = stream;
            MemoryStream resultStream = null;
            // The loop runs three times, so three header bytes are skipped; the fourth byte holds
            // flags stored inverted.
            for (int i = 1; i < 4; ++i)
                stream.ReadByte();
            ushort flags = (ushort)stream.ReadByte();
            flags = (ushort)~flags;
            // Bit 2 marks a DES-encrypted payload: 8 bytes of IV, then 8 bytes of key, follow the
            // header.
            if ((flags & (ushort)2) != (ushort)0) {
                DESCryptoServiceProvider serviceProvider = new DESCryptoServiceProvider();
                byte[] Key = new byte[8];
                stream.Read(Key, 0, 8);
                serviceProvider.IV = Key;
                byte[] productKey = new byte[8];
                stream.Read(productKey, 0, 8);
                bool rgbKeyEmpty = true;
                foreach (byte b in productKey) {
                    if (b != 0) {
                        rgbKeyEmpty = false;
                        break;
                    }
                }
                // An all-zero key is replaced by this assembly's public key token.
                if (rgbKeyEmpty)
                    productKey = GetPublicKeyToken(Assembly.GetExecutingAssembly());
                serviceProvider.Key = productKey;
                if (decryptedStream == null) {
                    if (decryptedCapacity == Int32.MaxValue)
                        decryptedStream.Capacity = (int)stream.Length;
                    else
                        decryptedStream.Capacity = decryptedCapacity;
                }
                // The shared buffer is rewound, not cleared, before each use.
                decryptedStream.Position = 0L;
                {
                    ICryptoTransform cryptTransform = serviceProvider.CreateDecryptor();
                    int blockSize = cryptTransform.InputBlockSize;
                    int numBlocksToBeRead = blockSize;
                        int blockSizeToDecrypt = cryptTransform.OutputBlockSize;
                        int numOutputBytes;
                        byte[] encryptedBuffer = new byte[blockSizeToDecrypt];
                        byte[] blockBuffer = new byte[blockSize];
                        int encPosition = (int)stream.Position;
                        // Whole blocks are transformed while more than one block remains; the tail
                        // goes through TransformFinalBlock so padding is handled.
                        for (; encPosition + numBlocksToBeRead < stream.Length;
                                    encPosition = encPosition + numBlocksToBeRead) {
                            stream.Read(blockBuffer, 0, blockSize);

                            // Decrypt and write to the result stream:
                            numOutputBytes = cryptTransform.TransformBlock(blockBuffer, 0, blockSize, encryptedBuffer, 0);
                            decryptedStream.Write(encryptedBuffer, 0, numOutputBytes);
                        }
                        stream.Read(blockBuffer, 0, (int)(stream.Length - encPosition));
                        byte[] finalDecryptionBuffer = cryptTransform.TransformFinalBlock(blockBuffer, 0, (int)(stream.Length - encPosition));
                        decryptedStream.Write(finalDecryptionBuffer, 0, finalDecryptionBuffer.Length);
                        resPositionStream = decryptedStream;
                        resPositionStream.Position = 0L;
                        // Assign the result stream as the one that will be unpacked:
                        resultStream = decryptedStream;
                }
            }
            // Bit 8 marks a deflate-compressed payload; it reads from the decrypted buffer when
            // bit 2 was also set, or else straight from the resource.
            if ((flags & (ushort)8) != (ushort)0) {
                if (inflatedStream == null) {
                    if (inflatedCapacity == Int32.MinValue)
                        inflatedStream.Capacity = (int)resPositionStream.Length * 2;
                    else
                        inflatedStream.Capacity = inflatedCapacity;
                }
                inflatedStream.Position = 0L;
                DeflateStream defStream = new DeflateStream(resPositionStream, CompressionMode.Decompress);
                const int size = 1000;
                byte[] buffer = new byte[size];
                int numOfBytes;
                do {
                    numOfBytes = defStream.Read(buffer, 0, size);
                    if (numOfBytes > 0)
                        inflatedStream.Write(buffer, 0, numOfBytes);
                }
                while (numOfBytes >= size);
                resultStream = inflatedStream;
            }
            if (resultStream != null)
                return resultStream.ToArray();
            else {
                // With neither flag set, the rest of the stream after the header is returned as
                // is.
                byte[] assemblyData = new byte[stream.Length - stream.Position];
                stream.Read(assemblyData, 0, assemblyData.Length);
                return assemblyData;
            }
        }
    }
}
