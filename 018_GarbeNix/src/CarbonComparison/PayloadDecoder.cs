namespace CarbonComparison
{
	using System;
	using System.IO;
	using System.IO.Compression;
	using System.Reflection;
	using System.Security;
	using System.Security.Cryptography;

	internal class PayloadDecoder
	{
		/// <summary>
		/// An object to lock
		/// </summary>
		private static readonly object LockObject = new object();

		/// <summary>
		/// A memory stream that receives the decrypted data
		/// </summary>
		private static readonly MemoryStream DecryptedStream = null;

		/// <summary>
		/// A memory stream that receives the decompressed data
		/// </summary>
		private static readonly MemoryStream DecompressedStream = null;

		/// <summary>
		/// Initializes static members of the <see cref="PayloadDecoder" /> class.
		/// </summary>
		static PayloadDecoder()
		{
			DecryptedStream = new MemoryStream(0);
			DecompressedStream = new MemoryStream(0);
			LockObject = new object();
		}

		/// <summary>
		/// Extracts the public key token from an assembly
		/// </summary>
		/// <param name="assembly">
		/// The assembly
		/// </param>
		/// <returns>
		/// The array of byte values
		/// </returns>
		private static Byte[] GetPublicKeyToken(Assembly assembly)
		{
			try
			{
				var fullName = assembly.FullName;
				var tokenIndex = fullName.IndexOf("PublicKeyToken=");
				if (tokenIndex < 0)
				{
					tokenIndex = fullName.IndexOf("publickeytoken=");
				}

				if (tokenIndex < 0)
				{
					return null;
				}

				tokenIndex += 15;
				if (fullName[tokenIndex] == 'n' ||
				    fullName[tokenIndex] == 'N')
				{
					return null;
				}

				String tokenText = fullName.Substring(tokenIndex, 16);
				var tokenValue = long.Parse(tokenText, System.Globalization.NumberStyles.HexNumber);
				var tokenBytes = BitConverter.GetBytes(tokenValue);
				Array.Reverse(tokenBytes);
				return tokenBytes;
			}
			catch
			{
			}

			return null;
		}

		/// <summary>
		/// Does the unwrapping of a stream
		/// </summary>
		/// <param name="stream">
		/// The Stream that should be unwrapped
		/// </param>
		/// <returns>
		/// A byte array, which is the decrypted/decompressed stream
		/// </returns>
		internal static Byte[] DecodeSynchronized(Stream stream)
		{
			Byte[] result;
			lock (LockObject)
			{
				result = DecodeStream(97, stream);
			}

			return result;
		}

		/// <summary>
		/// Calls <see cref="DecodeSynchronized"/>. If there is an exception related to host protection
		/// it calls the decoding directly.
		/// </summary>
		/// <param name="version">
		/// The version
		/// </param>
		/// <param name="stream">
		/// The stream
		/// </param>
		/// <returns>
		/// The decrypted stream
		/// </returns>
		internal static Byte[] DecodeWithFallback(Int64 version, Stream stream)
		{
			try
			{
				return DecodeSynchronized(stream);
			}
			catch (HostProtectionException)
			{
				return DecodeStream(97, stream);
			}
		}

		/// <summary>
		/// Does the unwrapping of a stream
		/// </summary>
		/// <param name="version">
		/// This value determines what encryption should be used.
		/// </param>
		/// <param name="stream">
		/// The Stream that should be unwrapped
		/// </param>
		/// <returns>
		/// A byte array, which is the decrypted/decompressed stream
		/// </returns>
		internal static Byte[] DecodeStream(Int64 version, Stream stream)
		{
			// Ignore dummy stream set in the file header
			for (var index = 1; index < 4; index++)
			{
				stream.ReadByte();
			}

			var flags = (UInt16)stream.ReadByte();

			// ~ = Reverses the truth
			flags = (UInt16)~flags;

			MemoryStream output = null;

			// Only decrypt in the first version of PayloadDecoder and above
			var source = stream;
			if ((flags & 2) != 0)
			{
				var des = new DESCryptoServiceProvider();
				var iv = new Byte[8];
				stream.Read(iv, 0, 8);
				des.IV = iv;
				var key = new Byte[8];
				stream.Read(key, 0, 8);
				Boolean keyIsEmpty = true;
				foreach (var keyByte in key)
				{
					if (keyByte != 0)
					{
						keyIsEmpty = false;
						break;
					}
				}

				if (keyIsEmpty)
				{
					key = GetPublicKeyToken(Assembly.GetExecutingAssembly());
				}

				des.Key = key;

				DecryptedStream.SetLength(0);
				DecryptedStream.Position = 0;

				var decryptor = des.CreateDecryptor();
				var blockSize = decryptor.InputBlockSize;
				var outputBuffer = new Byte[decryptor.OutputBlockSize];
				var inputBuffer = new Byte[decryptor.InputBlockSize];
				var position = (int)stream.Position;
				while (position + blockSize < stream.Length)
				{
					stream.Read(inputBuffer, 0, blockSize);
					var written = decryptor.TransformBlock(inputBuffer, 0, blockSize, outputBuffer, 0);
					DecryptedStream.Write(outputBuffer, 0, written);
					position += blockSize;
				}

				stream.Read(inputBuffer, 0, (int)(stream.Length - position));
				var finalBlock = decryptor.TransformFinalBlock(inputBuffer, 0, (int)(stream.Length - position));
				DecryptedStream.Write(finalBlock, 0, finalBlock.Length);
				source = DecryptedStream;
				source.Position = 0;
				output = DecryptedStream;
			}

			// Only decompress in the first version of PayloadDecoder and above
			if ((flags & 8) != 0)
			{
				// Reset stream
				DecompressedStream.SetLength(0);
				DecompressedStream.Position = 0;

				// Unfortunately DeflateStream doesn't support Length/Seek which we need to let us care about decompression
				var deflate = new DeflateStream(source, CompressionMode.Decompress);
				Int32 bufferSize = 1000, read;
				var buffer = new Byte[bufferSize];
				do
				{
					read = deflate.Read(buffer, 0, bufferSize);
					if (read > 0)
					{
						DecompressedStream.Write(buffer, 0, read);
					}
				} while (read > 0);

				output = DecompressedStream;
			}

			// In the initial release of this class there was no credential file required
			// And it was not possible to tell if an encrypted file being opened actually contained
			// the encrypted stream.  Effectivelty, the code would return the original stream that
			// had been opened.  With this code we either handled encrypted and compressed or not at
			// all.  So, there is the case where we can have a stream that is neither encrypted,
			// nor compressed.  In this case we need to set up an array to return when we have an
			// original file that was not encrypted and not compressed.
			//
			// I am leaving this optimization in place since previous tests showed that this
			// code would actually use the least amount of memory to encode and decode when no
			// compression, nor encryption, had been used.
			if (output != null)
			{
				return output.ToArray();
			}

			var remaining = new Byte[stream.Length - stream.Position];
			stream.Read(remaining, 0, remaining.Length);
			return remaining;
		}
	}
}
