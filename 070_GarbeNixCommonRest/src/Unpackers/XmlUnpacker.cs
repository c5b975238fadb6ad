/*
 * Reads rows and single values out of XML text with XPath. Both public methods strip anything
 * before the first '<', parse the text through LoadDocument, then run XPath queries against _nsm,
 * the prefix table that the constructor builds once and every later call shares. UnpackData makes
 * one dictionary for each element the root query matches and fills each key from a query run
 * relative to that element. GetSingleValue returns the text of the first element a path matches.
 */
namespace GarbeNix.Common.Rest.Unpackers
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using System.Xml.XPath;

    public class XmlUnpacker : IUnpacker
    {
        /// <summary>
        /// Stays null when the parameterless constructor is used or no namespaces are given;
        /// queries then run with no prefix mapping, so prefixed names in a path can't resolve.
        /// </summary>
        private readonly XmlNamespaceManager _nsm;

        public XmlUnpacker()
        {
        }

        public XmlUnpacker(IEnumerable<XmlNamespace> namespaces)
        {
            // Reuses the array when one is passed, so the sequence is enumerated only once.
            var ns = namespaces as XmlNamespace[] ?? namespaces.ToArray();

            if (!ns.Any())
            {
                return;
            }

            // Each prefix maps to its Uri; later calls read this table but never change it.
            _nsm = new XmlNamespaceManager(new NameTable());

            foreach (var n in ns)
            {
                _nsm.AddNamespace(n.Prefix, n.Uri);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        public IList<Dictionary<string, object>> UnpackData(
            Dictionary<string, string> xPathQueries,
            string rootXPathQuery,
            string packedData)
        {
            if (xPathQueries == null)
            {
                throw new ArgumentNullException("xPathQueries");
            }

            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            var unpackedData = new List<Dictionary<string, object>>();

            using (var sr = new StringReader(CleanByteOrderMark(packedData)))
            {
                var xDoc = LoadDocument(sr);

                // The root query selects the elements that become rows, one row for each element.
                var root = xDoc.XPathSelectElements(rootXPathQuery, _nsm);

                var elements = root as XElement[] ?? root.ToArray();
                // When nothing matches, an empty list is returned rather than an error.
                if (!elements.Any())
                {
                    return unpackedData;
                }

                foreach (var element in elements)
                {
                    var unpackedDatum = new Dictionary<string, object>();

                    foreach (var q in xPathQueries)
                    {
                        // A query counts as an attribute read only when its last '/' segment
                        // starts with "@": "item/@id" does, while "item[@id='3']/name" doesn't and
                        // is read as an element.
                        var xPathAttribute = false;

                        if (q.Value.Contains("@"))
                        {
                            var queryResults = q.Value.Split('/');
                            xPathAttribute = queryResults[queryResults.Length - 1].StartsWith("@", StringComparison.CurrentCulture);
                        }

                        if (xPathAttribute)
                        {
                            // For attribute paths XPathEvaluate returns a sequence; the first
                            // attribute's value is stored, or null when none matches.
                            var attribute = ((IEnumerable)element.XPathEvaluate(q.Value, _nsm)).Cast<XAttribute>().FirstOrDefault();
                            unpackedDatum.Add(q.Key, attribute?.Value);
                        }
                        else
                        {
                            var elemData = element.XPathSelectElement(q.Value, _nsm);
                            // An element with child elements is stored as its XML markup so nested
                            // structure survives; a leaf stores its text, and a missing element
                            // stores null.
                            if (elemData != null && elemData.HasElements)
                            {
                                unpackedDatum.Add(q.Key, elemData?.ToString());
                            }
                            else
                            {
                                unpackedDatum.Add(q.Key, elemData?.Value);
                            }
                        }
                    }
                        
                    unpackedData.Add(unpackedDatum);
                }
            }

            return unpackedData;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public object GetSingleValue(string packedData, string tokenPath)
        {
            // Unlike StringUnpacker, an empty path throws here instead of returning the data.
            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            if (string.IsNullOrEmpty(tokenPath))
            {
                throw new ArgumentNullException("tokenPath");
            }

            using (var sr = new StringReader(CleanByteOrderMark(packedData)))
            {
                var root = LoadDocument(sr);
                // The stored namespace manager is passed so prefixed paths resolve as in
                // UnpackData.
                var element = root.XPathSelectElement(tokenPath, _nsm);

                if (element != null)
                {
                    // Value joins the text of all descendants, so a non-leaf element returns its
                    // text run together without markup.
                    return element.Value;
                }
            }

            return null;
        }

        /// <summary>
        /// DTDs are parsed but, with XmlResolver null, no external entity or DTD is fetched;
        /// whitespace-only text between elements is dropped.
        /// </summary>
        private static XDocument LoadDocument(TextReader reader)
        {
            var settings = new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Parse,
                IgnoreWhitespace = true,
                XmlResolver = null
            };

            using (var xmlReader = XmlReader.Create(reader, settings))
            {
                return XDocument.Load(xmlReader);
            }
        }

        /// <summary>
        /// Trims any characters before the first '&lt;', so "xx&lt;a/&gt;" becomes "&lt;a/&gt;";
        /// text that starts with '&lt;' or has none is returned as is.
        /// </summary>
        private static string CleanByteOrderMark(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            
            // Remove everything before the first < (including the byte order mark)
            var indexOfOpenArrowBracket = value.IndexOf('<');

            if (indexOfOpenArrowBracket > 0)
            {
                value = value.Substring(indexOfOpenArrowBracket, value.Length - indexOfOpenArrowBracket);
            }

            return value;
        }
    }
}
