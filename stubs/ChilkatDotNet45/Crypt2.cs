// Stand-in for Chilkat.Crypt2: symmetric decryption of encoded strings (AES / CBC or ECB) through
// System.Security.Cryptography, with the key set from encoded text or derived from a password.
using System;
using System.Security.Cryptography;
using System.Text;

namespace Chilkat
{
    public class Crypt2 : ChilkatBase
    {
        private byte[] _key;

        public string CryptAlgorithm { get; set; } = "aes";
        public string CipherMode { get; set; } = "cbc";
        public int KeyLength { get; set; } = 128;

        /// <summary>Encoding of the cipher text given to the *ENC methods: "base64" or "hex".</summary>
        public string EncodingMode { get; set; } = "base64";

        public string Charset { get; set; } = "utf-8";

        /// <summary>Initialisation vector; all zeros unless set.</summary>
        public byte[] IV { get; set; }

        /// <summary>A key of KeyLength bits derived from the password (the leading bytes of its SHA-256 hash), encoded.</summary>
        public string GenEncodedSecretKey(string password, string encoding)
        {
            using (var sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(password ?? string.Empty));
                var key = new byte[KeyLength / 8];
                Array.Copy(hash, key, Math.Min(key.Length, hash.Length));
                Succeed("GenEncodedSecretKey");
                return Encode(key, encoding);
            }
        }

        public void SetEncodedKey(string keyStr, string encoding) => _key = Decode(keyStr, encoding);

        public string DecryptStringENC(string encodedEncryptedData)
        {
            try
            {
                if (!string.Equals(CryptAlgorithm, "aes", StringComparison.OrdinalIgnoreCase))
                    throw new NotSupportedException("Algorithm " + CryptAlgorithm + " is not supported");
                if (_key == null)
                    throw new InvalidOperationException("No key has been set");
                byte[] data = Decode(encodedEncryptedData, EncodingMode);
                using (var aes = Aes.Create())
                {
                    aes.KeySize = _key.Length * 8;
                    aes.Key = _key;
                    aes.IV = IV ?? new byte[16];
                    aes.Mode = string.Equals(CipherMode, "ecb", StringComparison.OrdinalIgnoreCase) ? System.Security.Cryptography.CipherMode.ECB : System.Security.Cryptography.CipherMode.CBC;
                    aes.Padding = PaddingMode.PKCS7;
                    using (var decryptor = aes.CreateDecryptor())
                    {
                        byte[] plain = decryptor.TransformFinalBlock(data, 0, data.Length);
                        Succeed("DecryptStringENC");
                        return Encoding.GetEncoding(Charset).GetString(plain);
                    }
                }
            }
            catch (Exception ex)
            {
                Fail("DecryptStringENC", ex);
                return null;
            }
        }

        private static string Encode(byte[] data, string encoding) =>
            string.Equals(encoding, "hex", StringComparison.OrdinalIgnoreCase)
                ? BitConverter.ToString(data).Replace("-", string.Empty)
                : Convert.ToBase64String(data);

        private static byte[] Decode(string text, string encoding)
        {
            if (!string.Equals(encoding, "hex", StringComparison.OrdinalIgnoreCase))
                return Convert.FromBase64String(text);
            var bytes = new byte[text.Length / 2];
            for (int i = 0; i < bytes.Length; i++)
                bytes[i] = Convert.ToByte(text.Substring(i * 2, 2), 16);
            return bytes;
        }
    }
}
