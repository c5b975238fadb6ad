using System;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Security.Cryptography;

namespace A
{
  /// <summary>
  /// Utility class to handle encrypted streams.
  /// </summary>
  internal class Encoder
  {
    /// <summary>
    /// Guards the shared static streams below, which every decode reuses.
    /// </summary>
    private static readonly object syncObj = new object();
    private static readonly int MaxDecryptedSize = Int32.MaxValue;
    private static readonly int MaxDeflatedSize  = Int32.MinValue;
    /// <summary>
    /// Reused across calls and rewound rather than cleared, so a shorter second payload would leave
    /// the old tail behind in ToArray.
    /// </summary>
    private static readonly MemoryStream decryptedStream = new MemoryStream(0);
    private static readonly MemoryStream deflatedStream = new MemoryStream(0);
    private static readonly byte ignored;

    /// <summary>
    /// Retrieves the resource name from the specified assembly.
    /// </summary>
    /// <param name="asm">The assembly.</param>
    /// <returns>The resource.</returns>
    private static string GetResourceName(Assembly asm)
    {
      var fullname = asm.FullName;
      int sepIndex = fullname.IndexOf(',');
      if (sepIndex >= 0)
        fullname = fullname.Substring(0, sepIndex);
      return fullname;
    }

    /// <summary>
    /// Gets the public key token.
    /// </summary>
    /// <param name="asm">The assembly.</param>
    /// <returns>The public key.</returns>
    private static byte[] GetPublicKeyToken(Assembly asm)
    {
      try
      {
        var fullname = asm.FullName;
        // Both casings are tried, and the 15 added below is the length of "PublicKeyToken=".
        int pktIndex = fullname.IndexOf("PublicKeyToken=");
        if (pktIndex < 0)
          pktIndex = fullname.IndexOf("publickeytoken=");
        if (pktIndex < 0)                   // no public key token
          return null;
        pktIndex += 15;
        // "null" means the assembly is unsigned, which gives no token.
        if (fullname[pktIndex] == 'n' || fullname[pktIndex] == 'N')
          return null;                      // no public key
        // A token is 16 hex digits; parsing to a long and reversing the little-endian bytes gives
        // 8 bytes in written order.
        string sToken = fullname.Substring(pktIndex, 16);
        long token = long.Parse(sToken, System.Globalization.NumberStyles.HexNumber);
        byte[] buf = BitConverter.GetBytes(token);
        Array.Reverse(buf);
        return buf;
      }
      catch
      {
      }
      // Any parse or index failure also ends up here and returns null.
      return null;
    }

    /// <summary>
    /// Decodes the specified stream.
    /// </summary>
    /// <param name="encoded">The encoded stream.</param>
    /// <returns>The decoded stream.</returns>
    internal static byte[] ReadDecoded(Stream encoded)
    {
      lock (syncObj)
      {
        return ReadDecrypted(97, encoded);
      }
    }

    /// <summary>
    /// Reads the optimized stream.
    /// </summary>
    /// <param name="ignored">An ignored value.</param>
    /// <param name="encrypted">The encrypted stream.</param>
    /// <returns>The decrypted data.</returns>
    internal static byte[] ReadOptimized(long ignored, Stream encrypted)
    {
      try
      {
        return ReadDecoded(encrypted);
      }
      catch (System.Security.HostProtectionException)
      {
        // This fallback path runs without the lock held.
        return ReadDecrypted(97, encrypted);
      }
    }

    /// <summary>
    /// Reads the decrypted stream.
    /// </summary>
    /// <param name="ignored">An unused value.</param>
    /// <param name="encrypted">The encrypted stream.</param>
    /// <returns>The decrypted data.</returns>
    internal static byte[] ReadDecrypted(long ignored, Stream encrypted)
    {
      // The stream must be positioned at the header: three skipped bytes, then one options byte
      // stored inverted.
      Stream decoded = encrypted;
      MemoryStream tmp = null;

      // read skip values
      for (int i = 1; i < 4; ++i)
        encrypted.ReadByte();

      // read options byte
      ushort options = (ushort)encrypted.ReadByte();
      // invert options
      options = (ushort)~options;
      // check encryption bit
      if ((options & (int)(1 << 1)) != 0)
      {
        // the stream has been encrypted
        var des = new DESCryptoServiceProvider();

        // read iv
        byte[] buffer = new byte[8];
        // After the 8-byte IV comes an 8-byte key, and the ciphertext runs from there to the end
        // of the stream.
        encrypted.Read(buffer, 0, 8);
        des.IV = buffer;

        // read key
        buffer = new byte[8];
        encrypted.Read(buffer, 0, 8);

        // special case: empty key is replaced by pkt
        bool isNull = true;
        foreach (byte b in buffer)
        {
          if (b != (byte)0)
          {
            isNull = false;
            break;
          }
        }
        if (isNull)
          buffer = GetPublicKeyToken(Assembly.GetExecutingAssembly());
        des.Key = buffer;

        decryptedStream.Position = 0;

        ICryptoTransform decryptor = des.CreateDecryptor();
        int inputBlockSize = decryptor.InputBlockSize;
        int outputBlockSize = decryptor.OutputBlockSize;

        byte[] output = new byte[outputBlockSize];
        byte[] input = new byte[inputBlockSize];

        // decrypt all but the last block, this block is transformed by TransformFinalBlock
        int ri = (int)encrypted.Position;
        // The strict less-than always leaves one block, possibly partial, for TransformFinalBlock
        // so that padding is removed there.
        for (; ri + inputBlockSize < encrypted.Length; ri += inputBlockSize)
        {
          encrypted.Read(input, 0, inputBlockSize);
          int len = decryptor.TransformBlock(input, 0, inputBlockSize, output, 0);
          decryptedStream.Write(output, 0, len);
        }

        // decrypt the last block
        encrypted.Read(input, 0, (int)(encrypted.Length - ri));
        byte[] final = decryptor.TransformFinalBlock(input, 0, (int)(encrypted.Length - ri));
        decryptedStream.Write(final, 0, final.Length);

        // rewind the position for a following decompression
        decryptedStream.Position = 0;
        decoded = decryptedStream;
        tmp = decryptedStream;
      }
      // check compression bit
      if ((options & (int)(1 << 3)) != 0)
      {
        // the stream was compressed
        deflatedStream.Position = 0;

        // This reads from the decrypted stream when the encryption bit was set, otherwise straight
        // from the source stream.
        var examples = new DeflateStream(decoded, CompressionMode.Decompress);

        byte[] buffer = new byte[1000];
        // Transfer buffers until all data is written
        int len;
        // The loop stops on the first short read, which assumes the deflate stream returns full
        // buffers until it reaches the end.
        do
        {
          len = examples.Read(buffer, 0, 1000);
          if (len > 0)
            deflatedStream.Write(buffer, 0, len);
        } while (len >= 1000);
        tmp = deflatedStream;
      }

      // result is a memory stream
      if (tmp != null)
        return tmp.ToArray();
      else
      {
        // With neither bit set, the bytes after the header are returned unchanged.
        byte[] result = new byte[encrypted.Length - encrypted.Position];
        encrypted.Read(result, 0, result.Length);
        return result;
      }
    }
  }
}
