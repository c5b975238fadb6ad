using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using Xunit;

namespace GarbeNix.Common.Tests
{
    public class EncodingTests
    {
        [Fact]
        public void FileVersion_ComparesPartsNumerically()
        {
            Assert.True(new FileVersion("1.10") > new FileVersion("1.9.9.9"));
            Assert.Equal(new FileVersion("2.0.0.0"), new FileVersion("2"));
            Assert.Equal("1.2.3.4", new FileVersion(" 1.2.3.4 ").ToString());
        }

        [Fact]
        public void FileVersion_RejectsMalformedText()
        {
            Assert.Throws<System.FormatException>(() => new FileVersion("1.2.3.4.5"));
            Assert.Throws<System.FormatException>(() => new FileVersion("1..2"));
            Assert.Throws<System.FormatException>(() => new FileVersion("1.70000"));
        }

        [Fact]
        public void CompressibleString_RoundTripsShortLongAndNull()
        {
            var longText = string.Concat(Enumerable.Repeat("SELECT * FROM dbo.Table; ", 200));
            CompressibleString compressed = longText;
            Assert.True(compressed.ArraySize < Encoding.UTF8.GetByteCount(longText));
            Assert.Equal(longText, (string)compressed);

            CompressibleString shortOne = "abc";
            Assert.Equal("abc", (string)shortOne);
            Assert.Null((string)(CompressibleString)(string)null);
        }

        [Fact]
        public void StreamEncrypt_DecryptGivesBackTheBytes()
        {
            var payload = Encoding.UTF8.GetBytes("<request eKey=\"x\" />");
            var cipher = new MemoryStream();
            using (var encryptStream = StreamEncrypt.Encrypt(cipher))
            {
                encryptStream.Write(payload, 0, payload.Length);
            }

            var decrypted = new MemoryStream();
            using (var decryptStream = StreamEncrypt.Decrypt(new MemoryStream(cipher.ToArray())))
            {
                decryptStream.CopyTo(decrypted);
            }

            Assert.NotEqual(payload, cipher.ToArray());
            Assert.Equal(payload, decrypted.ToArray());
        }

        [Fact]
        public void StringEncrypt_DecryptGivesBackTheText()
        {
            var encrypted = StringEncrypt.Encrypt("p@ss wörd");
            Assert.NotEqual("p@ss wörd", encrypted);
            Assert.Equal("p@ss wörd", StringEncrypt.Decrypt(encrypted));
        }
    }
}
