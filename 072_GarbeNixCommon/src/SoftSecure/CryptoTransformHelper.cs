/*
 * Runs a string through a caller-supplied ICryptoTransform using in-memory streams. Encrypt writes
 * the text through a write-mode CryptoStream with a StreamWriter and returns the collected bytes.
 * Decrypt wraps the given bytes in a read-mode CryptoStream and reads the text back with a
 * StreamReader. Both return null when an ArgumentNullException arises inside the stream pipeline,
 * and other exceptions propagate.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Security.Cryptography;

namespace GarbeNix.Common.SoftSecure
{
    public static class CryptoTransformHelper
    {
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public static byte[] Encrypt(string plaintext, ICryptoTransform transform)
        {
            // Stays null if the catch below runs, so callers must handle a null result.
            byte[] cipherText = null;

            try
            {
                using (var ms = new MemoryStream())
                {
                    var cs = new CryptoStream(ms, transform, CryptoStreamMode.Write);

                    try
                    {
                        using (var sw = new StreamWriter(cs))
                        {
                            sw.Write(plaintext);
                        }
                    }
                    finally
                    {
                        if (cs != null) cs.Dispose();
                    }

                    // Read only after the CryptoStream is disposed, because disposing flushes the
                    // final block into the memory stream.
                    cipherText = ms.ToArray();
                }
            }
            catch (ArgumentNullException)
            {
            }

            return cipherText;
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public static string Decrypt(byte[] cipherText, ICryptoTransform transform)
        {
            // A null input throws here, unlike an ArgumentNullException raised inside the streams,
            // which yields null.
            if (cipherText == null)
            {
                throw new ArgumentNullException("cipherText");
            }

            string plaintext = null;

            try
            {
                using (var ms = new MemoryStream())
                {
                    ms.Write(cipherText, 0, cipherText.Length);
                    // Rewinds after writing, so the CryptoStream reads the ciphertext from its
                    // first byte instead of from the end.
                    ms.Position = 0;

                    using (var cs = new CryptoStream(ms, transform, CryptoStreamMode.Read))
                    {
                        var sr = new StreamReader(cs);

                        try
                        {
                            plaintext = sr.ReadToEnd();
                        }
                        finally
                        {
                            if (sr != null) sr.Dispose();
                        }
                    }
                }
            }
            catch (ArgumentNullException)
            {
                // Ignore this exception; malformed cipher messages yield null.
            }

            // Null when the catch above ran; exception types other than ArgumentNullException are
            // not caught.
            return plaintext;
        }
    }
}
