/*
 * Wraps a caller's stream in AES-CBC encryption or decryption. Both methods derive the same
 * 32-byte (AES-256) key with PBKDF2 (Rfc2898DeriveBytes) from fixed password and salt text, and
 * both use the same fixed IV, so data written through Encrypt can be read back through Decrypt.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace GarbeNix.Common.Helper {

	[Localizable(false)]
	public static class StreamEncrypt {

		/// <summary>
		/// Returns a read-mode CryptoStream: reading it pulls ciphertext from decodableStream and
		/// yields plaintext. The caller owns the returned stream and must dispose it.
		/// </summary>
		public static Stream Decrypt( Stream decodableStream ) {
			var data = Encoding.ASCII.GetBytes( "XsdkjCZ0!slsldit3kJSDsRID" );
			var salt = Encoding.ASCII.GetBytes( "rpXzlJKJFn8IiBUx" );
			const String password = @"sldk`1`1SJSDZXJZsltlsksdis!)(!@#_(S0S2!)(|SSl";
			const int iterations = 2;
			const int keySizeInBytes = 32;

			using( var keyBytesGenerator = new Rfc2898DeriveBytes( password, salt, iterations ) ) {
				var keyBytes = keyBytesGenerator.GetBytes( keySizeInBytes );
				using( var crypto = new AesCryptoServiceProvider() ) {
					crypto.Mode = CipherMode.CBC;
					// AES takes a one-block IV: the first 16 bytes of the IV text.
					Array.Resize( ref data, crypto.BlockSize / 8 );
					var decryptor = crypto.CreateDecryptor( keyBytes, data );

					return new CryptoStream( decodableStream, decryptor, CryptoStreamMode.Read );
				}
			}
		}

		/// <summary>
		/// Returns a write-mode CryptoStream: bytes written to it are encrypted into
		/// encodableStream. The final padded block is written only when the returned stream is
		/// flushed or disposed.
		/// </summary>
		public static Stream Encrypt( Stream encodableStream ) {
			var data = Encoding.ASCII.GetBytes( "XsdkjCZ0!slsldit3kJSDsRID" );
			var salt = Encoding.ASCII.GetBytes( "rpXzlJKJFn8IiBUx" );
			const String password = @"sldk`1`1SJSDZXJZsltlsksdis!)(!@#_(S0S2!)(|SSl";
			const int iterations = 2;
			const int keySizeInBytes = 32;

			using( var keyBytesGenerator = new Rfc2898DeriveBytes( password, salt, iterations ) ) {
				var keyBytes = keyBytesGenerator.GetBytes( keySizeInBytes );
				using( var crypto = new AesCryptoServiceProvider() ) {
					crypto.Mode = CipherMode.CBC;
					// AES takes a one-block IV: the first 16 bytes of the IV text.
					Array.Resize( ref data, crypto.BlockSize / 8 );
					var encryptor = crypto.CreateEncryptor( keyBytes, data );

					return new CryptoStream( encodableStream, encryptor, CryptoStreamMode.Write );
				}
			}
		}
	}
}
