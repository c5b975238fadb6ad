using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Methods for compressing byte arrays.
	/// </summary>
	public static class ArrayCompression {
		/// <summary>
		/// Compresses a Byte Array
		/// </summary>
		/// <param name="array">Byte Array</param>
		/// <returns>Base 64 String for Compressed array.</returns>
		public static string CompressToBase64String(byte[] array) {
			var compressedBytes = CompressArray(array);
			return (compressedBytes == null) ? null : Convert.ToBase64String(compressedBytes);
		}

		/// <summary>
		/// Decompresses a Base 64 String for Compressed Array back into the actual Byte Array.
		/// </summary>
		/// <returns>Decompressed Byte Array</returns>
		public static byte[] DecompressFromBase64String(string encodedContent) {
			var compressedBytes = Convert.FromBase64String(encodedContent);

			// An empty string decodes to zero bytes and yields null, not an empty array. Invalid
			// Base64 throws FormatException.
			return (compressedBytes.Length < 1) ? null : DecompressArray(compressedBytes);
		}

        /// <summary>
        ///   Compresses a byte array.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen true.")]
		private static byte[] CompressArray(byte[] array) {
			using(var outputMemoryStream = new MemoryStream()) {
				using(var zip = new GZipStream(outputMemoryStream, CompressionMode.Compress, true)) {
					using(var outZipBinaryStream = new BinaryWriter(zip)) {
						// The Int32 length prefix must stay in step with DecompressArray. For
						// example, a 3-byte array is written as 4 length bytes plus 3 data bytes,
						// 7 bytes before gzip.
						outZipBinaryStream.Write(array.Length);
						outZipBinaryStream.Write(array);
					}
				}

				// Read only after the GZipStream is disposed, which flushes the final block.
				// leaveOpen true keeps this stream readable.
				return outputMemoryStream.ToArray();
			}
		}

        /// <summary>
        ///   Decompresses a byte array.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen true.")]
		private static byte[] DecompressArray(byte[] compressedArray) {
			using(var inputMemoryStream = new MemoryStream(compressedArray)) {
				using(var zip = new GZipStream(inputMemoryStream, CompressionMode.Decompress, true)) {
					using(var inputZipBinaryReader = new BinaryReader(zip)) {
						var length = inputZipBinaryReader.ReadInt32();
						// ReadBytes returns a shorter array if the data ends early, so truncated
						// input gives fewer bytes rather than an error.
						return inputZipBinaryReader.ReadBytes(length);
					}
				}
			}
		}
	}
}
