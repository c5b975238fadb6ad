/*
 * Holds one stored assembly: its bytes, name, version, publish time and entry-point flag. It also
 * offers static helpers that pass byte arrays through ArrayCompression's Base64 string form.
 */
using GarbeNix.Common.Helper;
using System;
using System.Text;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class AssemblyItemModel
    {
        public long Id { get; set; }
        public Guid EntryPointUniqueId { get; set; }

        public byte[] Content { get; set; }

        public bool IsEntryPoint { get; set; }

        public string Name { get; set; }

        public string AssemblyVersion { get; set; }

        public DateTime LastPublishedDate { get; set; }

        /// <summary>
        /// Turns the Base64 string from ArrayCompression.CompressToBase64String into UTF-8 bytes,
        /// so the result can be stored in Content.
        /// </summary>
        public static byte[] CompressArray(byte[] array)
        {
            if (array == null)
            {
                throw new ArgumentNullException(nameof(array));
            }
            return Encoding.UTF8.GetBytes(ArrayCompression.CompressToBase64String(array));
        }

        /// <summary>
        /// Reverses CompressArray in the opposite order: it decodes the UTF-8 text, then hands it
        /// to ArrayCompression. Input must therefore come from CompressArray.
        /// </summary>
        public static byte[] DecompressArray(byte[] compressedBytes)
        {
            return ArrayCompression.DecompressFromBase64String(Encoding.UTF8.GetString(compressedBytes));
        }
    }
}
