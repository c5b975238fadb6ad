/*
 * Encrypts and decrypts strings with AES, using a key and IV derived from a password and Base64
 * text for the ciphertext. Both methods derive the same values with Uniques.Get, using 8233
 * iterations for the key and 1295 for the IV, so text encrypted with one password decrypts only
 * with that same password.
 */
namespace GarbeNix.Common.SoftSecure
{
    using System;
    using System.Security.Cryptography;

    public static class SimpleSafe
    {
        public static string Decrypt(string cipherText, string password)
        {
            using (var aes = new AesCryptoServiceProvider())
            {
                // For AES, BlockSize is 128, so both the derived key and the IV are 16 bytes,
                // which puts the provider into 128-bit key mode.
                aes.Key = Uniques.Get(password, aes.BlockSize, 8233);
                aes.IV = Uniques.Get(password, aes.BlockSize, 1295);

                var transform =
                    aes.CreateDecryptor();

                return CryptoTransformHelper.Decrypt(
                    Convert.FromBase64String(cipherText), transform);
            }
        }

        public static string Encrypt(string plaintext, string password)
        {
            using (var aes = new AesCryptoServiceProvider())
            {
                aes.Key = Uniques.Get(password, aes.BlockSize, 8233);
                aes.IV = Uniques.Get(password, aes.BlockSize, 1295);

                var transform =
                    aes.CreateEncryptor();

                return Convert.ToBase64String(CryptoTransformHelper.Encrypt(
                    plaintext, transform));
            }
        }
    }
}
