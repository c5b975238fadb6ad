/*
 * Re-indents an XML string by loading it into an XmlDocument and writing its content back through
 * an indented XmlTextWriter into memory. Input that fails to parse as XML is returned unchanged.
 */
using System.IO;
using System.Text;
using System.Xml;

namespace GarbeNix.TaskFactory.PrettyFormatting
{
    public class XmlPrettyFormatting : IPrettyFormat
    {
        public string Format(string dataToFormat)
        {
            string xmlString = "";
            var memoryStream = new MemoryStream();
            var xmlTextWriter = new XmlTextWriter(memoryStream, Encoding.Unicode);
            var xmlDocument = new XmlDocument();
            // A null resolver stops the document from resolving external resources such as DTDs
            // during LoadXml.
            xmlDocument.XmlResolver = null;

            try
            {
                // Malformed XML throws XmlException here, which the catch turns into returning the
                // original text.
                xmlDocument.LoadXml(dataToFormat);
                xmlTextWriter.Formatting = Formatting.Indented;
                xmlDocument.WriteContentTo(xmlTextWriter);
                xmlTextWriter.Flush();
                memoryStream.Flush();
                // Rewinds the stream so the reader starts at the first written byte. The writer
                // was created with UTF-16 encoding.
                memoryStream.Position = 0;
                var streamReader = new StreamReader(memoryStream);
                xmlString = streamReader.ReadToEnd();
            }
            catch (XmlException)
            {
                xmlString = dataToFormat;
            }
            finally
            {
                // Closing the XmlTextWriter also closes the memory stream underneath it.
                if (xmlTextWriter != null)
                    xmlTextWriter.Close();
            }
            return xmlString;
        }
    }
}
