using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Xml;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Xml Path extractor utility.
    /// </summary>
    public static class XPathExtractor
    {
        /// <summary>
        /// Extracts the node for the specified path.
        /// </summary>
        /// <param name="xml">The XML.</param>
        /// <param name="path">The path.</param>
        /// <returns>The node that specified path points to.  Null if the path did not yield a result.</returns>
        [SuppressMessage("Microsoft.Design", "CA1059:MembersShouldNotExposeCertainConcreteTypes", MessageId = "System.Xml.XmlNode", Justification = "Required for CodeGen.")]
        public static XmlNode ExtractNode(string xml, string path)
        {
            using (StringReader sr = new StringReader(xml))
            {
                // Namespaces are off so paths can name prefixed elements without a namespace
                // manager, and null resolvers stop external entities and DTDs from being fetched.
                var xtr = new XmlTextReader(sr) { Namespaces = false, XmlResolver = null };
                var doc = new XmlDocument { XmlResolver = null };
                doc.Load(xtr);
                // Returns the first match in document order, or null when the path matches
                // nothing.
                return doc.SelectSingleNode(path);
            }
        }
    }
}
