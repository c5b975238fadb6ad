/*
 * Derives repeatable byte arrays from a string using PBKDF2 (Rfc2898DeriveBytes) with a fixed
 * salt, so the same source, size and iteration count always give the same bytes.
 */
using System.Diagnostics.CodeAnalysis;
using System.Security.Cryptography;

namespace GarbeNix.Common.SoftSecure
{
  [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Uniques", Justification = "Is correct." )]
  public static class Uniques
  {
    static readonly byte[] salt = { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };
    public static byte[] Get( string source, int bits, int iterations )
    {
      // Integer division, so 128 bits gives 16 bytes and 100 bits gives 12.
      int bytes = bits / 8;
      return new Rfc2898DeriveBytes( source, salt, iterations ).GetBytes( bytes );
    }
  }
}
