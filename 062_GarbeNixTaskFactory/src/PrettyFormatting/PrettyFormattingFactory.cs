/*
 * Chooses a pretty-printer by enum value and provides the XML implementation. That implementation
 * reparses the text with XmlDocument and writes it back out indented through an in-memory writer.
 * Text that is not well-formed XML is returned unchanged.
 */
namespace GarbeNix.TaskFactory.PrettyFormatting
{
    using System;
    using System.IO;
    using System.Text;
    using System.Xml;

    public class PrettyFormattingFactory
    {
        public enum PrettyFormatTypeEnum
        { 
            /// <summary>
            /// Numbering starts at 1, so default(PrettyFormatTypeEnum), which is 0, matches no
            /// named case.
            /// </summary>
            Json = 1,
            Xml
        }

        /// <summary>
        /// Factory method to return the appropriate pretty formatting object for the type that is passed in.
        /// </summary>
        /// <param name="type">Enum type determining what pretty print formatter class we will get from this factory</param>
        /// <returns>IPrettyFormat interface to the given pretty print formatter.</returns>
        public static IPrettyFormat GetPrettyFormat(PrettyFormatTypeEnum type)
        {
            switch (type)
            {
                case PrettyFormatTypeEnum.Json:
                    {
                        return new JsonPrettyFormatting();
                    }
                case PrettyFormatTypeEnum.Xml:
                    {
                        return new XmlPrettyFormatting();
                    }

                // Any undefined value, including 0, gets the XML formatter.
                default:
                    {
                        return new XmlPrettyFormatting();
                    }
            }
        }

    
    }
    public class XmlPrettyFormatting : IPrettyFormat
    {
        public string Format(string dataToFormat)
        {
            string response = "";
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (XmlTextWriter xmlTextWriter = new XmlTextWriter(memoryStream, Encoding.Unicode))
                {
                    XmlDocument xmlDocument = new XmlDocument();
                    // A null resolver keeps the document from resolving external resources while
                    // loading.
                    xmlDocument.XmlResolver = null;
                    try
                    {
                        xmlDocument.LoadXml(dataToFormat);
                        xmlTextWriter.Formatting = System.Xml.Formatting.Indented;
                        xmlDocument.WriteContentTo(xmlTextWriter);
                        xmlTextWriter.Flush();
                        memoryStream.Flush();
                        // Rewinds the stream so the reader starts from the first byte written
                        // rather than from the end.
                        memoryStream.Position = 0;

                        response = new StreamReader(memoryStream).ReadToEnd();
                    }
                    catch (XmlException)
                    {
                        // Only XmlException is caught here, and in that case the input text is
                        // returned as given.
                        response = dataToFormat;
                    }
                }
            }

            return response;
        }
    }
}
