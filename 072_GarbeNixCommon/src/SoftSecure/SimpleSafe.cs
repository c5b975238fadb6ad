/*
 * Encrypts and decrypts strings with Rijndael, deriving both key and IV from the password through
 * Uniques with different iteration counts. The output is Base64, and Decrypt needs the same
 * password to get the text back.
 */
using System.Security.Cryptography;

namespace GarbeNix.Common.SoftSecure
{
  public static class SimpleSafe
  {
    public static string Encrypt( string plaintext, string password )
    {
      using (RijndaelManaged aes = new RijndaelManaged())
          {
        // The length in bits is taken from aes.BlockSize, which defaults to 128 for
        // RijndaelManaged, so Uniques returns 16 bytes.
        aes.Key = Uniques.Get( password, aes.BlockSize, 8233 );
        aes.IV = Uniques.Get( password, aes.BlockSize, 1295 );
        
        return System.Convert.ToBase64String( CryptoTransformHelper.Encrypt( plaintext, aes.CreateEncryptor() ) );
      }
    }
    public static string Decrypt( string cipherText, string password )
    {
      using (RijndaelManaged aes = new RijndaelManaged())
      {
        // These iteration counts must match those in Encrypt, or the derived key and IV differ and
        // decryption fails.
        aes.Key = Uniques.Get( password, aes.BlockSize, 8233 );
        aes.IV = Uniques.Get( password, aes.BlockSize, 1295 );

        return CryptoTransformHelper.Decrypt( System.Convert.FromBase64String( cipherText ), aes.CreateDecryptor() );
      }
    }
  }
}
