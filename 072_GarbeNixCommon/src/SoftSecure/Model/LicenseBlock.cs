/*
 * Wraps an encrypted, Base64-encoded license in a text block between BEGIN and END marker lines.
 * Make serializes a SignedLicense, encrypts it with Rijndael using the password as key and the
 * salt as IV, and Base64-encodes the bytes. Extract reverses these steps. ToString lays Data out
 * in lines between the markers, and the string constructor strips the markers and line breaks
 * again, so a pasted block comes back to the same Data.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class LicenseBlock : IXElementSerializable
    {
        /// <summary>
        /// Characters per body line in ToString; 130 characters of Data give lines of 60, 60 and
        /// 10.
        /// </summary>
        internal const int MaximumLineDataLength = 60;
        internal const string StartOfLicenseText = "--------- BEGIN LICENSE ---------";
        internal const string EndOfLicenseText = "---------- END LICENSE ----------";

        private string _Data;

        public LicenseBlock() { }

        public LicenseBlock(string data)
        {
            Data = GetCleanedData(data);
        }

        public string Data
        {
            get { return _Data; }
            set { _Data = value; }
        }

        /// <summary>
        /// Data must be set, since it is enumerated directly. A line is flushed only when a 61st
        /// character arrives, so Data of exactly 60 characters gives one body line, and empty Data
        /// gives just the two marker lines.
        /// </summary>
        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();
            using (StringWriter writer = new StringWriter(builder, CultureInfo.InvariantCulture))
            {
                writer.WriteLine(StartOfLicenseText);
                StringBuilder lineBuilder = new StringBuilder(MaximumLineDataLength);
                foreach (char ch in Data)
                {
                    if (lineBuilder.Length == MaximumLineDataLength)
                    {
                        writer.WriteLine(lineBuilder.ToString());
                        lineBuilder.Remove(0, MaximumLineDataLength);
                    }
                    lineBuilder.Append(ch);
                }
                if (lineBuilder.Length > 0) writer.WriteLine(lineBuilder.ToString());
                writer.WriteLine(EndOfLicenseText);
            }
            return builder.ToString();
        }

        /// <summary>
        /// The password becomes the Rijndael key and the salt its IV, so Extract needs the same
        /// pair to read the block back.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters",
            Justification = "Considered. Thought it was a stupid idea.")]
        public static LicenseBlock Make(SignedLicense signedLicense, byte[] password, byte[] salt)
        {
            StringBuilder builder = new StringBuilder();

            string licenseXml;
            using (StringWriter writer = new StringWriter(builder, CultureInfo.InvariantCulture))
            {
                signedLicense.SaveContentTo(writer);
            }
            licenseXml = builder.ToString();

            using (RijndaelManaged crypto = new RijndaelManaged())
            {
                crypto.KeySize = 256;
                // Convert.ToBase64String adds no line breaks and no marker text, so the
                // constructor's cleaning leaves this string unchanged.
                return
                    new LicenseBlock(
                        Convert.ToBase64String(CryptoTransformHelper.Encrypt(licenseXml, crypto.CreateEncryptor(password, salt))));
            }
        }

        /// <summary>
        /// Only a null block throws. Any exception from Base64 decoding, decryption or loading
        /// makes the method return null, so callers must test the result.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Generic exceptions want to be caught here to deter hacking.")]
        public static SignedLicense Extract(LicenseBlock block, byte[] password, byte[] salt)
        {
            if (block == null) throw new ArgumentNullException("block");

            try
            {
                byte[] arBytes = Convert.FromBase64String(block.Data);
                using (RijndaelManaged crypto = new RijndaelManaged())
                {
                    crypto.KeySize = 256;
                    using (StringReader reader = new StringReader(CryptoTransformHelper.Decrypt(arBytes, crypto.CreateDecryptor(password, salt))))
                    {
                        SignedLicense license = new SignedLicense();
                        license.LoadContentFrom(reader);
                        return license;
                    }
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Without a BEGIN marker the text starts at index 0, and without an END marker it runs to
        /// the end, so bare Data passes through. Only CR and LF are removed, not spaces. Null or
        /// empty input throws ArgumentNullException, and an END marker placed before BEGIN gives a
        /// negative length that Substring rejects.
        /// </summary>
        protected static string GetCleanedData(string data)
        {
            if (string.IsNullOrEmpty(data)) throw new ArgumentNullException("data");

            int startOfLicense = data.IndexOf(StartOfLicenseText, StringComparison.Ordinal);
            int endOfLicense = data.IndexOf(EndOfLicenseText, StringComparison.Ordinal);

            startOfLicense = (startOfLicense == -1 ? 0 : startOfLicense + StartOfLicenseText.Length);
            endOfLicense = endOfLicense == -1 ? data.Length : endOfLicense;

            return data.Substring(startOfLicense, endOfLicense - startOfLicense).Replace("\n", string.Empty).Replace("\r", string.Empty);
        }

        public XElement ToXElement()
        {
            return new XElement("lb", Data);
        }

        /// <summary>
        /// Takes the element text as it is, without the marker and line-break cleaning that the
        /// string constructor does.
        /// </summary>
        public void FromXElement(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");

            Data = element.Value;
        }
    }
}
