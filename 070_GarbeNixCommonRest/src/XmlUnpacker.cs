/*
 * Reads XML text into rows of string values chosen by XPath, and reads the text of one element by
 * XPath. UnpackData loads the text through LoadDocument and takes every element matching the root
 * query as a row. It then evaluates each named query against that row element, treating paths that
 * contain "@" as attribute lookups and all others as element lookups. GetSingleValue loads the
 * text the same way and searches from the document node. Both methods load through LoadDocument,
 * so its reader settings apply to every call.
 */
namespace GarbeNix.Common.Rest
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using System.Xml.XPath;

    public class XmlUnpacker : IUnpacker
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        public System.Collections.Generic.IList<System.Collections.Generic.Dictionary<string, object>> UnpackData(System.Collections.Generic.Dictionary<string, string> xPathQueries, string rootXPathQuery, string packedData)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException(nameof(packedData));
            }

            if (xPathQueries == null)
            {
                throw new ArgumentNullException(nameof(xPathQueries));
            }

            // Only null is rejected for the root query; its syntax is first checked when the XPath
            // engine runs it.
            if (rootXPathQuery == null)
            {
                throw new ArgumentNullException(nameof(rootXPathQuery));
            }

            IList<Dictionary<string, object>> result = new List<Dictionary<string, object>>();

            using (StringReader reader = new StringReader(packedData))
            {
                XDocument doc = LoadDocument(reader);
                // The root query runs from the document node, e.g. "/list/item" selects every item
                // element under list; the sequence is lazy, so the query runs once for Any and
                // again for the loop.
                IEnumerable<XElement> items = doc.XPathSelectElements(rootXPathQuery); // Find our root level XMLs
                // No matching element gives an empty list.
                if (!items.Any())
                {
                    return result;
                }

                foreach (XElement xml in items)
                {
                    Dictionary<string, object> r = new Dictionary<string, object>();
                    foreach (KeyValuePair<string, string> query in xPathQueries)
                    {
                        if (query.Value.Contains("@"))
                        {
                            // Example: for <item id="7"><name>a</name></item> and the query "@id",
                            // XPathEvaluate yields the attribute nodes and the value "7" of the
                            // first one is stored; no match stores null.
                            XAttribute att = ((System.Collections.IEnumerable)xml.XPathEvaluate(query.Value)).Cast<XAttribute>().FirstOrDefault();
                            r.Add(query.Key, att?.Value);
                        }
                        else
                        {
                            // Only the first matching element is used, and its Value joins all
                            // descendant text, so <name>a</name> under the row gives "a"; no match
                            // stores null.
                            XElement element = xml.XPathSelectElement(query.Value);
                            r.Add(query.Key, element?.Value);
                        }
                    }

                    result.Add(r);
                }
            }

            return result;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public object GetSingleValue(string packedData, string tokenPath)
        {
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException(nameof(packedData));
            }

            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException(nameof(tokenPath));
            }

            using (var reader = new StringReader(packedData))
            {
                XDocument doc = LoadDocument(reader);
                // The path is evaluated from the document node, and only the text of the first
                // matching element is returned, or null when none match.
                XElement xml = doc.XPathSelectElement(tokenPath);
                return xml?.Value ?? null;
            }
        }

        private static XDocument LoadDocument(TextReader reader)
        {
            // DTDs are skipped rather than processed or rejected, the null resolver stops external
            // resources from being fetched, and whitespace-only text nodes are dropped.
            XmlReaderSettings settings = new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Ignore,
                XmlResolver = null,
                IgnoreWhitespace = true
            };

            // Readers made by XmlReader.Create do not close the given TextReader by default, so
            // the caller's using block still owns it.
            using (XmlReader xmlReader = XmlReader.Create(reader, settings))
            {
                return XDocument.Load(xmlReader);
            }
        }
    }
}
