namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    using System;
    using System.Security.Cryptography;

    /// <summary>
    /// This class is used to return a version of a hash algorithm used in SSIS
    /// </summary>
    public class Hasher : IHasher
    {
        internal readonly HashAlgorithm _algorithm;

        /// <summary>
        /// Stored as an int custom property on each output column, so reordering or inserting
        /// members changes which algorithm saved packages get.
        /// </summary>
        public enum HashType
        {
            /// <summary>
            /// None means unset; the transform rejects an output column whose HashType is None.
            /// </summary>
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
        /// An unknown hash type leaves the algorithm null, so the first CreateHash or ToString call
        /// then throws.
        /// </summary>
        public Hasher(HashType hashtype)
        {
            _algorithm = CreateHashAlgorithm(hashtype);
        }

        public override string ToString()
        {
            return _algorithm.ToString();
        }

        private HashAlgorithm CreateHashAlgorithm(HashType hashtype)
        {
            switch (hashtype)
            {
                case HashType.Md5:
                    return MD5.Create();
                case HashType.Ripemd160:
                    return RIPEMD160.Create();
                case HashType.Sha1:
                    return SHA1.Create();
                case HashType.Sha256:
                    return SHA256.Create();
                case HashType.Sha384:
                    return SHA384.Create();
                case HashType.Sha512:
                    return SHA512.Create();
                case HashType.Crc32B:
                    return new GarbeNix.Common.SoftSecure.Crc32();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Only the first bufferUsed bytes are hashed; the rest of data is spare capacity and must
        /// not affect the result.
        /// </summary>
        public string CreateHash(byte[] data, int bufferUsed)
        {
            return ConvertToString(_algorithm.ComputeHash(data, 0, bufferUsed));
        }

        /// <summary>
        /// Convert a byte array to a string.
        /// </summary>
        /// <param name="value">Byte array to be converted.</param>
        /// <returns>The hexadecimal string representation of whole byte array.</returns>
        public static string ConvertToString(byte[] value)
        {
            // Every byte becomes two uppercase hex digits, so an MD5 digest of 16 bytes gives 32
            // characters.
            return ConvertToString(value, 0, value.Length);
        }

        /// <summary>
        /// Convert a byte array to a string.
        /// </summary>
        /// <param name="value">Byte array to be converted.</param>
        /// <param name="startIndex">The position in <i>byteArray</i> to begin converting to the string.
        /// </param>
        /// <param name="length">Number of bytes of <i>byteArray</i> to convert to the string.
        /// </param>
        /// <returns>
        /// The hex string representation of the specified byte array.
        /// </returns>
        public static string ConvertToString(byte[] value, int startIndex, int length)
        {
            // Validate Parameters
            if (value == null)
            {
                throw new ArgumentNullException("byteArray");
            }

            int valueLen = value.Length;
            // A startIndex equal to the length is allowed only when it is 0, so an empty array
            // converts to an empty string.
            if (startIndex < 0 || startIndex >= valueLen && startIndex > 0)
            {
                throw new ArgumentOutOfRangeException("startIndex");
            }

            int countToConvert = length;
            if (countToConvert < 0)
            {
                throw new ArgumentOutOfRangeException("length");
            }

            // Rejects ranges that run past the end, e.g. startIndex 3 with length 2 on a 4 byte
            // array.
            if (startIndex > valueLen - countToConvert)
            {
                throw new ArgumentException("Arguments too small");
            }

            // Get out early
            if (countToConvert == 0)
            {
                return string.Empty;
            }

            // Convert. Two chars per byte.
            char[] hexOutput = new char[countToConvert * 2];
            int outputStringIdx; // index into 'sHexOutput' for next char
            int curByte; // current byte

            for (outputStringIdx = 0, curByte = startIndex; 
                 outputStringIdx < countToConvert * 2; 
                 outputStringIdx += 2)
            {

                // The high nibble comes first, so byte 0xAF gives "AF" and byte 10 gives "0A".
                byte b = value[curByte++];

                hexOutput[outputStringIdx] = GetHexValue(b / 16); ////diviving by 16 moves to next nible.
                hexOutput[outputStringIdx + 1] = GetHexValue(b % 16); ////get the nibling right(the End) of the byte.
            }

            return new string(hexOutput, 0, hexOutput.Length);
        }

        private string HexString(byte[] p)
        {
            char[] hexChars = new char[p.Length * 2];
            byte nibble;
            int byteIndex = 0;
            for (int i = 0; byteIndex < p.Length; i++)
            {
                nibble = (byte)(p[byteIndex] >> 4);
                hexChars[i] = (char)((nibble > 9) ? (nibble + 0x37) : (nibble + 0x30));
                nibble = (byte)(p[byteIndex] & 15);
                hexChars[++i] = (char)((nibble > 9) ? (nibble + 0x37) : (nibble + 0x30));
                byteIndex++;
            }
            return new string(hexChars);
        }

        private static char GetHexValue(int i)
        {
            if (i < 10)
            {
                return (char)(i + 0x30);
            }
            // Values 10 to 15 map to 'A' to 'F', so output is uppercase.
            return (char)((i - 10) + 0x41);
        }
    }
}
