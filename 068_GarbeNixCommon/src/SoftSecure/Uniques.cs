/*
 * Turns a string into a fixed number of derived bytes with PBKDF2 through Rfc2898DeriveBytes,
 * which uses HMAC-SHA1 by default, over a constant salt. The same source, length and iteration
 * count therefore always give the same bytes.
 */
namespace GarbeNix.Common.SoftSecure
{
    using System.Diagnostics.CodeAnalysis;
    using System.Security.Cryptography;

    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Uniques", Justification="Is correct.")]
    public static class Uniques
    {
        private static readonly byte[] Salt = new byte[]
            {
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00
            };

        public static byte[] Get(string source, int bits, int iterations)
        {
            // Integer division drops leftover bits: bits 128 gives 16 bytes, and bits 130 also
            // gives 16.
            int bytes = bits / 8;

            using (var deriver =
                new Rfc2898DeriveBytes(source, Salt, iterations))
            {
                return deriver.GetBytes(bytes);
            }
        }
    }
}
