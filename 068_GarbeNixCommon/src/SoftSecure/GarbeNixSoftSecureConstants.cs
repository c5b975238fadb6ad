/*
 * Supplies the concrete configuration values that the licensing and account code reads through the
 * abstract SoftSecureConstants base. Service identifiers and endpoint addresses are returned as
 * literals. The license block password, its salt and the license public key XML are stored only as
 * AES ciphertext and are rebuilt on each read. Each of those three getters builds a new AES
 * provider with the shared static Key and Iv, decrypts its own embedded array in one
 * TransformFinalBlock call, and turns every plaintext byte into one char. Nothing is cached here;
 * the base class caches only the bytes it derives from the password.
 */
namespace GarbeNix.Common.SoftSecure
{
    using System;
    using System.Security.Cryptography;
    using System.Text;
    using GarbeNix.Common.Helper;

    public class GarbeNixSoftSecureConstants : SoftSecureConstants
    {
        /// <summary>
        /// 32-byte key shared by all three decrypting getters. Its length matches the 256-bit
        /// KeySize they set, and changing it leaves every embedded ciphertext undecryptable.
        /// </summary>
        private static readonly byte[] Key = new byte[]
            {
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00
            };
        /// <summary>
        /// 16-byte initialization vector, matching the 128-bit AES block size the provider
        /// requires. Each embedded ciphertext must have been produced with this same key and IV
        /// pair.
        /// </summary>
        private static readonly byte[] Iv = new byte[]
            {
                0x02, 0x78, 0x29, 0xf0, 0xda, 0xef, 0x6d, 0xae, 0xc4, 0xee, 0xbf, 0x8f,
                0x94, 0x89, 0xab, 0x20
            };

        public override string AccountServicesClientId
        {
            get
            {
                return "<account-services-client-id>";
            }
        }

        public override string AccountServicesClientSecret
        {
            get
            {
                return "<account-services-client-secret>";
            }
        }

        public override string AccountServicesScopeId
        {
            get
            {
                return "<account-services-client-id>";
            }
        }

        public override Uri AccountServicesUrl
        {
            get
            {
                // Each read creates a new Uri instance, so two reads never return the same object
                // reference.
                return new Uri("https://account.vendor.example/");
            }
        }

        public override Uri AppServicesUrl
        {
            get
            {
                return new Uri("https://apps.vendor.example/");
            }
        }

        public override string LicenseBlockPassword
        {
            get
            {
                // This ciphertext is 16 bytes, one AES block, so with the provider's default PKCS7
                // padding the plaintext is at most 15 characters.
                byte[] encrypted = new byte[]
                    {
                        214, 6, 104, 33, 5, 252, 219, 89, 152, 150, 97, 46, 240, 217, 106, 7
                    };
                var decrypted = new StringBuilder();
                using (var aes = new AesCryptoServiceProvider())
                {
                    // Setting KeySize alone would leave a freshly generated random key; the
                    // following Key assignment replaces it, which is what makes the decryption
                    // reproducible.
                    aes.KeySize = 256;
                    aes.Key = Key;
                    aes.IV = Iv;

                    // CreateDecryptor uses the provider's default CBC mode and PKCS7 padding; a
                    // mismatched key, IV or array can make TransformFinalBlock throw a
                    // CryptographicException when the padding check fails.
                    foreach (byte value in aes.CreateDecryptor()
                            .TransformFinalBlock(encrypted, 0, encrypted.Length))
                    {
                        // Each byte becomes one char directly, so bytes above 127 map to the
                        // matching Latin-1 code points rather than being decoded as UTF-8.
                        decrypted.Append((char)value);
                    }
                }

                return decrypted.ToString();
            }
        }

        public override string LicenseBlockSalt
        {
            get
            {
                // Same single-block layout as the password ciphertext, so the salt string is also
                // at most 15 characters.
                byte[] encrypted = new byte[]
                    {
                        21, 133, 52, 239, 83, 176, 56, 68, 11, 48, 15, 200, 65, 112, 220, 46
                    };
                var decrypted = new StringBuilder();
                using (var aes = new AesCryptoServiceProvider())
                {
                    aes.KeySize = 256;
                    aes.Key = Key;
                    aes.IV = Iv;

                    foreach (byte value in aes.CreateDecryptor()
                            .TransformFinalBlock(encrypted, 0, encrypted.Length))
                    {
                        decrypted.Append((char)value);
                    }
                }

                return decrypted.ToString();
            }
        }

        public override string LicensePublicKeyXml
        {
            get
            {
                // Multi-block ciphertext decrypted the same way; CBC decryption needs its length
                // to stay a multiple of 16 bytes.
                byte[] encrypted = new byte[]
                    {
                        71, 210, 184, 14, 253, 215, 79, 223, 218, 144, 66, 3, 19, 13, 94, 71, 103, 204, 43, 152,
                        61, 14, 61, 70, 136, 167, 15, 149, 31, 44, 240, 168, 166, 73, 96, 216, 71, 113, 224, 60,
                        4, 34, 40, 214, 224, 113, 0, 188, 103, 142, 249, 198, 202, 212, 138, 233, 240, 168, 61, 81,
                        128, 101, 15, 35, 156, 187, 93, 252, 7, 224, 5, 240, 193, 194, 187, 120, 155, 41, 247, 233,
                        162, 78, 158, 34, 212, 52, 212, 131, 95, 31, 83, 27, 166, 179, 19, 73, 247, 9, 171, 124,
                        205, 36, 94, 245, 53, 61, 0, 27, 217, 65, 167, 50, 8, 237, 202, 173, 77, 47, 169, 73,
                        101, 84, 111, 221, 140, 39, 191, 88, 70, 197, 77, 200, 63, 3, 13, 192, 182, 222, 242, 198,
                        37, 42, 240, 174, 207, 191, 198, 210, 190, 73, 165, 206, 140, 222, 80, 185, 62, 190, 183, 204,
                        86, 67, 8, 79, 132, 176, 226, 16, 63, 199, 239, 142, 109, 226, 64, 2, 63, 135, 46, 25,
                        155, 131, 89, 8, 22, 118, 96, 203, 137, 197, 192, 193, 177, 67, 46, 30, 69, 7, 147, 81,
                        78, 226, 15, 155, 35, 231, 173, 177, 242, 94, 67, 245, 10, 109, 157, 3, 11, 121, 80, 188,
                        184, 120, 39, 216, 157, 85, 178, 118, 76, 28, 1, 193, 22, 79, 181, 148, 250, 232, 175, 32,
                        5, 236, 70, 255, 19, 217, 72, 19, 240, 174, 205, 188, 11, 169, 44, 249, 107, 251, 178, 64,
                        46, 220, 170, 28, 80, 76, 179, 108, 91, 151, 24, 63, 98, 232, 100, 104, 211, 152, 144, 5,
                        128, 37, 128, 249, 168, 243, 137, 33, 77, 50, 40, 112, 221, 67, 190, 92, 20, 174, 251, 72,
                        36, 93, 23, 194, 208, 208, 91, 9, 30, 4, 255, 5, 193, 160, 151, 151, 142, 30, 178, 241,
                        249, 211, 74, 152, 138, 205, 172, 67, 245, 138, 67, 122, 218, 125, 222, 28, 60, 144, 185, 180,
                        92, 188, 134, 205, 185, 169, 195, 204, 222, 131, 84, 243, 216, 136, 75, 58, 115, 254, 96, 130,
                        236, 43, 244, 111, 89, 233, 208, 169, 219, 246, 108, 88, 212, 61, 192, 19, 141, 86, 35, 10,
                        63, 128, 5, 120, 54, 143, 217, 154, 100, 25, 153, 11, 241, 198, 233, 225, 223, 150, 59, 171,
                        228, 16, 122, 60, 101, 137, 6, 76, 9, 69, 161, 27, 132, 230, 230, 221
                    };
                var decrypted = new StringBuilder();
                using (var aes = new AesCryptoServiceProvider())
                {
                    aes.KeySize = 256;
                    aes.Key = Key;
                    aes.IV = Iv;

                    foreach (byte value in aes.CreateDecryptor()
                            .TransformFinalBlock(encrypted, 0, encrypted.Length))
                    {
                        decrypted.Append((char)value);
                    }
                }

                // The XML text is returned as decrypted, with no check here that it parses as a
                // key.
                return decrypted.ToString();
            }
        }
    }
}
