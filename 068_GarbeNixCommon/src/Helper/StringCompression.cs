/*
 * Turns text into gzip-compressed Base64 and back. Strings are UTF-8 encoded, compressed into a
 * memory buffer and then Base64 encoded; decompression reverses those steps and sizes its output
 * buffer from the gzip trailer.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Helper {

	public static class StringCompression {
		#region Constants and Fields

		private static readonly Encoding Encoding = Encoding.UTF8;

		#endregion

		#region Public Methods

		public static String CompressToBase64String( this String contentsToCompress ) {
			var contentsAsBytes = Compress( contentsToCompress );
			return contentsAsBytes != null ? Convert.ToBase64String( contentsAsBytes ) : null;
		}

		/// <summary>
		/// An empty Base64 string decodes to zero bytes and returns null without reaching
		/// Decompress.
		/// </summary>
		public static String DecompressFromBase64String( this String contentsToCompress ) {
			var contentsAsBytes = Convert.FromBase64String( contentsToCompress );
			return contentsAsBytes.Length < 1 ? null : Decompress( contentsAsBytes );
		}

		#endregion

		#region Methods

		private static Byte[] Compress( String contentsToCompress ) {
			var contentsAsBytes = Encoding.GetBytes( contentsToCompress );

			using( var outputStream = new MemoryStream() ) {
				using( var zipStream = new GZipStream( outputStream, CompressionMode.Compress, leaveOpen: true ) ) {
					zipStream.Write( contentsAsBytes, 0, contentsAsBytes.Length );
					zipStream.Flush();
				}

				// The gzip stream has to be disposed before ToArray so that it writes its final
				// block and trailer; leaveOpen keeps the memory stream usable after that.
				return outputStream.ToArray();
			}
		}

		private static String Decompress( Byte[] contentsToDecompress ) {

			using( var inputStream = new MemoryStream( contentsToDecompress ) )
			using( var zipStream = new GZipStream( inputStream, CompressionMode.Decompress, leaveOpen: true ) ) {
				// The last four bytes of gzip data hold the uncompressed length modulo 2^32,
				// little-endian. For "hello" they are 05 00 00 00, so a 5-byte buffer is
				// allocated.
				var intSizeBytes = new Byte[ 4 ];
				inputStream.Position = inputStream.Length - 4;
				inputStream.Read( intSizeBytes, 0, 4 );

				var actualLength = BitConverter.ToInt32( intSizeBytes, 0 );
				// Rewinds after reading the trailer, so the gzip stream, which has read nothing
				// yet, starts decoding from the header.
				inputStream.Position = 0;
				var decompressedContents = new Byte[ actualLength ];
				var totalRead = 0;
				int read;
				while( totalRead < actualLength && ( read = zipStream.Read( decompressedContents, totalRead, actualLength - totalRead ) ) > 0 ) {
					totalRead += read;
				}
				return Encoding.GetString( decompressedContents );
			}
		}

		#endregion
	}
}
