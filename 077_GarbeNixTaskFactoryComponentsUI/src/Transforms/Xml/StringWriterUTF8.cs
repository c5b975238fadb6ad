using System.IO;
using System.Text;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{	
    /// <summary>
    /// Replacement for the StringWriter class.
    /// </summary>
    /// <remarks>
    /// The Encoding property in StringWriter contains a bug in .NET Framework
    /// v2.0 and earlier where it returns a value based on the OS instead
    /// of the string declared in the "encoding" part of the XML tag.  We
    /// cannot generate a valid XML fragment unless this value returns the
    /// value that is properly defined in the XML tag.
    /// </remarks>
    internal class StringWriterUTF8 : StringWriter
    {
        /// <summary>
        /// Overrides the Encoding property to correctly return UTF-8.
        /// </summary>
        public override Encoding Encoding
        {
            // Returning UTF-8 here makes an XmlWriter over this writer declare encoding="utf-8"
            // whatever the OS default is.
            get { return Encoding.UTF8; }
        }
    }
}
