/*
 * Encrypts strings to Base64 text and back by running their UTF-8 bytes through StreamEncrypt over
 * a memory buffer. Null and empty strings pass through unchanged.
 */
using System;
using System.IO;
using System.Text;

namespace GarbeNix.Common.Helper {

	public static class StringEncrypt {

		public static string Encrypt( string input ) {
			if( string.IsNullOrEmpty( input ) ) {
				return input;
			}
			using( var stream = new MemoryStream() ) {
				var bytes = Encoding.UTF8.GetBytes( input );
				using( var encryptedStream = StreamEncrypt.Encrypt( stream ) ) {
					encryptedStream.Write( bytes, 0, bytes.Length );
				}

				// The CryptoStream is disposed first so that its last padded block is written;
				// ToArray still returns the bytes after the memory stream is closed.
				return Convert.ToBase64String( stream.ToArray() );
			}
		}

		public static string Decrypt( string input ) {
			if( string.IsNullOrEmpty( input ) ) {
				return input;
			}
			using( var stream = new MemoryStream( Convert.FromBase64String( input ) ) ) {
				Stream decryptedStream = StreamEncrypt.Decrypt( stream );
				try {
					var bytes = new Byte[ 1024 ];
					using( var aux = new MemoryStream() ) {
						int length = 1024;

						// length starts at 1024 so the loop runs at least once, and it stops at
						// the first read that returns fewer than 1024 bytes. For example, reads of
						// 1024 and then 476 bytes collect 1500 bytes.
						while( length == 1024 ) {
							length = decryptedStream.Read( bytes, 0, 1024 );
							aux.Write( bytes, 0, length );
						}

						return Encoding.UTF8.GetString( aux.ToArray() );
					}
				}
				finally {
					if( decryptedStream != null ) {
						decryptedStream.Dispose();
					}
				}
			}
		}
	}
}
