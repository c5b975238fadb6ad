/*
 * Reduces a whole grid to one long checksum. Every cell is written by its column's type handler
 * into a SHA-256 stream whose output is discarded, and the resulting digest bytes are folded into
 * a long. Both row order and column order affect the result.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class GridExtensions.</summary>
    public static class GridExtensions
    {
        /// <summary>
        /// Returns a computed checksum value for an entire grid.
        /// </summary>
        /// <param name="grid">The grid.</param>
        public static long GetChecksum(this IGrid grid)
        {
            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            using (var sha256 = new SHA256Managed())
            {
                using (var cs = new CryptoStream(Stream.Null, sha256, CryptoStreamMode.Write))
                using (var bw = new BinaryWriter(cs, Encoding.UTF8))
                {
                    foreach (var row in grid)
                    {
                        for (var i = 0; i < grid.ColumnCount; i++)
                        {
                            grid.TypeHandlers[i].Write(row, bw);
                        }
                    }
                }

                // The digest is read only after the CryptoStream has been disposed, because
                // disposing it finalizes the hash. Reading Hash inside that block would be too
                // early.
                return sha256.Hash
                             .Aggregate(6203L, (current, t) => (current * 7879) + t);
            }
        }
    }
}
