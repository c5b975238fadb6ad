using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Text;
using System.Xml;

namespace GarbeNix.LegiTest.Core.Helper.PrettyPrint
{
    /// <summary>
    /// Class for handling Xml Formatting needs.
    /// </summary>
    public class XmlPrettyPrint : IPrettyPrint
    {
        #region Constructors

        /// <summary>
        /// Default Xml Pretty Print Constructor
        /// </summary>
        public XmlPrettyPrint() {}

        #endregion

        #region IPrettyPrint Members

        /// <summary>
        /// Formats dataToFormat into readable string representation.
        /// </summary>
        /// <param name="dataToFormat">Xml to format.</param>
        /// <returns>Pretty Print Version of String.</returns>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public string Format(string dataToFormat)
        {
            // If the text is not well-formed XML, the result stays empty instead of an exception
            // reaching the caller.
            var result = string.Empty;

            using (var memStream = new MemoryStream())
            using (var textWriter = new XmlTextWriter(memStream, Encoding.Unicode))
            {
                try
                {
                    var document = new XmlDocument();
                    // With no resolver, external DTDs and entities are not fetched while the text
                    // is loaded.
                    document.XmlResolver = null;
                    document.LoadXml(dataToFormat);

                    textWriter.Formatting = Formatting.Indented;
                    document.WriteContentTo(textWriter);

                    // The writer is flushed before the stream is rewound so all indented output is
                    // in the buffer before it is read back.
                    textWriter.Flush();
                    memStream.Flush();

                    memStream.Position = 0;

                    // The writer used UTF-16 and emits a byte order mark, so StreamReader detects
                    // the encoding from it.
                    result = new StreamReader(memStream).ReadToEnd();
                }
                    // DO NOT TOUCH
                    // Handle XML Errors, query, unable to serialize string as Xml Document, whatever.
                catch (XmlException) {}
            }

            return result;
        }

        #endregion
    }
}
