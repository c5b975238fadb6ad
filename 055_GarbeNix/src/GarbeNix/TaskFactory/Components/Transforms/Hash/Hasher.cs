/*
 * Wraps a .NET HashAlgorithm chosen from HashType and turns its digest into an uppercase
 * hexadecimal string. The constructor picks the algorithm once. CreateHash hashes the used part of
 * a byte buffer and hands the digest to ConvertToString, which writes two hex characters per byte
 * through GetHexValue.
 */
using System;
using System.Security.Cryptography;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.SoftSecure;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    public class Hasher : IHasher
    {
        internal readonly HashAlgorithm algorithm;
 
	    /// <summary>
	    /// For None, GetHashAlgorithmType matches no case and returns null, so algorithm is null.
	    /// </summary>
	    public enum HashType
	    {
	        None,
            Md5,
            Ripemd160,
            Sha1,
            Sha256,
            Sha384,
            Sha512,
            Crc32B
	    }

        /// <summary>
        /// One algorithm instance is created here and reused by every CreateHash call on this
        /// object.
        /// </summary>
        public Hasher(HashType hashtype)
        {
            algorithm = GetHashAlgorithmType(hashtype);
        }
        
        public override string ToString()
        {
            return algorithm.ToString();
        }

        private HashAlgorithm GetHashAlgorithmType(HashType theHash)
        {
            switch (theHash)
            {
                case (HashType.Md5):
                    return MD5.Create();
                case (HashType.Ripemd160):
                    return RIPEMD160.Create();
                case (HashType.Sha1):
                    return SHA1.Create();
                case (HashType.Sha256):
                    return SHA256.Create();
                case (HashType.Sha384):
                    return SHA384.Create();
                case (HashType.Sha512):
                    return SHA512.Create();
                case (HashType.Crc32B):
                    return new Crc32();
            }
            return null;
        }


        public string CreateHash(byte[] data, int bufferUsed)
        {
            // Hashes bytes 0 through bufferUsed-1 only.
            return ConvertToString(algorithm.ComputeHash(data, 0, bufferUsed));

        }



        public static string ConvertToString(byte[] value)
        {
            return ConvertToString(value, 0, value.Length);
        }

        /// <summary>
        /// An empty array passes with startIndex 0, because startIndex may equal the array length
        /// only when it is 0. startIndex plus length must not exceed the array length, and a length
        /// of 0 returns an empty string.
        /// </summary>
        public static string ConvertToString(byte[] value, int startIndex, int length)
        {
            if (value == null)
            {
                throw new ArgumentNullException("byteArray");
            }
            int valueLength = value.Length;
            if (startIndex < 0 || (startIndex >= valueLength && startIndex > 0))
            {
                throw new ArgumentOutOfRangeException("startIndex");
            }
            int count = length;
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException("length");
            }
            if (startIndex > valueLength - count)
            {
                throw new ArgumentException("Arguments too small");
            }
            if (count == 0)
            {
                return string.Empty;
            }
            // Each byte yields two characters, so the output has twice as many characters as the
            // number of bytes read.
            char[] hexChars = new char[count * 2];
            int charIndex = 0;
            int byteIndex = startIndex;
            for (charIndex = 0; charIndex < (count * 2); charIndex += 2)
            {
                var byteValue = value[byteIndex++];
                // Division by 16 gives the high nibble and the remainder gives the low one, high
                // first. For 0x3C (60), 60/16 = 3 and 60%16 = 12, giving "3C".
                hexChars[charIndex] = GetHexValue(byteValue / 0x10);
                hexChars[charIndex + 1] = GetHexValue(byteValue % 0x10);
            }
            return new string(hexChars, 0, hexChars.Length);
        }

        /// <summary>
        /// Adding 0x30 (ASCII '0') maps 0–9 to '0'–'9'. Adding to 0x41 (ASCII 'A') maps 10–15 to
        /// 'A'–'F', so 12 gives 0x41+2 = 'C' and the output is uppercase.
        /// </summary>
        private static char GetHexValue(int i)
        {
            if (i < 10)
            {
                return (char)(i + 0x30);
            }
            return (char)((i - 10) + 0x41);
        }
    }
}
