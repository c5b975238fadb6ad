using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Compares one XML document to another.
    /// </summary>
    public class XmlComparer
    {
        /// <summary>
        /// The XML that should be checked against the expectedXml.
        /// </summary>
        string actualXml;

        /// <summary>
        /// The XPath for nodes to exclude in the actual XML document.
        /// </summary>
        IEnumerable<string> excludeXpathActual;

        /// <summary>
        /// The XPath for nodes to exclude from the expected XML document.
        /// </summary>
        IEnumerable<string> excludeXpathExpected;

        /// <summary>
        /// The XML to use as the compare base.
        /// </summary>
        string expectedXml;

        /// <summary>
        /// The XPath for nodes to include from the actual XML document.
        /// </summary>
        IEnumerable<string> includeXpathActual;

        /// <summary>
        /// The XPath for nodes to include from the expected XML document.
        /// </summary>
        IEnumerable<string> includeXpathExpected;

        /// <summary>
        /// Initializes a new instance of the XmlComparer class.
        /// </summary>
        /// <param name="expectedXml">The expected XML.</param>
        /// <param name="actualXml">The actual XML.</param>
        /// <param name="excludeXpathExpected">The XPath for nodes to exclude from the expected XML document.</param>
        /// <param name="excludeXpathActual">The XPath for nodes to exclude from the actual XML document.</param>
        /// <param name="includeXpathExpected">The XPath for nodes to include from the expected XML document.</param>
        /// <param name="includeXpathActual">The XPath for nodes to include from the actual XML document.</param>
        /// <param name="ignoreWhitespace">A value indicating if whitespace should be ignored.</param>
        /// <param name="ignoreAttributeOrder">A value indicating if attribute order should be ignored.</param>
        public XmlComparer(string expectedXml, string actualXml, string includeXpathExpected, string includeXpathActual, string excludeXpathExpected, string excludeXpathActual, bool ignoreWhitespace, bool ignoreAttributeOrder)
        {
            // An empty string is rejected together with null, because neither can be loaded as a
            // document.
            if (string.IsNullOrEmpty(expectedXml))
            {
                throw new ArgumentNullException(nameof(expectedXml));
            }

            if (string.IsNullOrEmpty(actualXml))
            {
                throw new ArgumentNullException(nameof(actualXml));
            }

            this.ExpectedXml = expectedXml;
            this.ActualXml = actualXml;
            this.IncludeXpathExpected = SplitXpath(includeXpathExpected);
            this.IncludeXpathActual = SplitXpath(includeXpathActual);
            this.ExcludeXpathExpected = SplitXpath(excludeXpathExpected);
            this.ExcludeXpathActual = SplitXpath(excludeXpathActual);
            this.IgnoreWhiteSpace = ignoreWhitespace;
            this.IgnoreAttributeOrder = ignoreAttributeOrder;
        }

        /// <summary>
        /// Gets or sets the XML that should be checked against the ExpectedResults.
        /// </summary>
        public string ActualXml
        {
            get { return this.actualXml; }
            set { this.actualXml = value; }
        }

        /// <summary>
        /// Gets or sets the XPath for nodes to exclude in the actual XML document.
        /// </summary>
        public IEnumerable<string> ExcludeXpathActual
        {
            get { return this.excludeXpathActual; }
            set { this.excludeXpathActual = value; }
        }

        /// <summary>
        /// Gets or sets the XPath for nodes to exclude from the expected XML document.
        /// </summary>
        public IEnumerable<string> ExcludeXpathExpected
        {
            get { return this.excludeXpathExpected; }
            set { this.excludeXpathExpected = value; }
        }

        /// <summary>
        /// Gets or sets the XML that should be used as the base for the comparison.
        /// </summary>
        public string ExpectedXml
        {
            get { return this.expectedXml; }
            set { this.expectedXml = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether attribute order should be ignored.
        /// </summary>
        public bool IgnoreAttributeOrder { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether whitespace should be ignored.
        /// </summary>
        public bool IgnoreWhiteSpace { get; set; }

        /// <summary>
        /// Gets or sets the XPath for nodes to include from the actual XML document.
        /// </summary>
        public IEnumerable<string> IncludeXpathActual
        {
            get { return this.includeXpathActual; }
            set { this.includeXpathActual = value; }
        }

        /// <summary>
        /// Gets or sets the XPath for nodes to include from the expected XML document.
        /// </summary>
        public IEnumerable<string> IncludeXpathExpected
        {
            get { return this.includeXpathExpected; }
            set { this.includeXpathExpected = value; }
        }

        /// <summary>
        /// Performs the comparison.
        /// </summary>
        public XmlCompareResult CompareXml()
        {
            // The two flags are carried straight into the diff options; they take effect only in
            // CompareDocuments.
            var diffOptions = new XmlDiffOptions
            {
                IgnoreAttributeOrder = this.IgnoreAttributeOrder,
                StripWhitespace = this.IgnoreWhiteSpace
            };

            // Each side is filtered with its own include and exclude paths before the diff, so the
            // two documents can be trimmed differently.
            var expectedXml = PrepareXmlFile(this.ExpectedXml, this.IncludeXpathExpected, this.ExcludeXpathExpected);
            var actualXml = PrepareXmlFile(this.ActualXml, this.IncludeXpathActual, this.ExcludeXpathActual);
            var diff = new XmlDiff(expectedXml, actualXml);
            // The success flag is decided by XmlCompareResult from whether the diff list is empty,
            // not by this return value.
            diff.CompareDocuments(diffOptions);

            return new XmlCompareResult(diff.DiffNodeList);
        }

        /// <summary>
        /// Split the XPath into a collection.
        /// </summary>
        /// <param name="xpath">The XPath to evalute.</param>
        /// <returns>The resulting collection.</returns>
        static IEnumerable<string> SplitXpath(string xpath)
        {
            // Several paths in one string are separated by '|', so "/a/b|/a/c" becomes two
            // entries. Because the split is on every '|', an XPath union cannot be passed as one
            // path. Null or empty input gives an empty set.
            return !string.IsNullOrEmpty(xpath) ? xpath.Split('|') : Enumerable.Empty<string>();
        }

        /// <summary>
        /// Prepares XML file for compare
        /// </summary>
        /// <returns>The prepared XML document.</returns>
        static string PrepareXmlFile(
            string xml,
            IEnumerable<string> includeXpaths,
            IEnumerable<string> excludeXpaths)
        {
            var xmlDocument = new XmlDocument();
            // Parsing happens here, so malformed XML throws an XmlException from this method
            // rather than from the constructor.
            xmlDocument.LoadXml(xml);

            // Exclusions run before inclusions, so an excluded node is already gone when an
            // include path would select it or one of its ancestors.
            foreach (var xpath in excludeXpaths)
            {
                // Only the first match of each exclude path is removed; a path that matches
                // several nodes leaves the rest in place.
                var removeNode = xmlDocument.SelectSingleNode(xpath);

                // A path that matches nothing is skipped quietly rather than treated as an error.
                if (removeNode != null)
                {
                    var parent = removeNode.ParentNode;
                    var removed = parent?.RemoveChild(removeNode);
                }
            }

            // The includes are materialised once so that the emptiness test below does not
            // enumerate a lazy sequence a second time.
            IEnumerable<string> includeXpathEnumerable = includeXpaths as string[];

            if (includeXpathEnumerable == null)
            {
                includeXpathEnumerable = includeXpaths.ToArray();
            }

            // With no include paths the whole document is compared, minus any exclusions already
            // applied.
            if (!includeXpathEnumerable.Any())
            {
                return xmlDocument.InnerXml;
            }

            // Each include path contributes at most its first matching node.
            var xmlNodes = includeXpathEnumerable.Select(xpath => xmlDocument.SelectSingleNode(xpath));

            // Paths that match nothing are dropped, and the remaining fragments are joined in the
            // order the paths were given; for example, includes "/a/b|/a/c" over <a><b/><c/></a>
            // yield "<b/><c/>".
            var extractedXmlNodes = xmlNodes.Where(extractedNode => extractedNode != null).Aggregate(string.Empty, (accumulated, node) => accumulated + node.OuterXml);

            // The fragments are wrapped in a single element so the result stays a document with
            // one root even when several nodes or none were selected.
            return "<ComparisonRoot>" + extractedXmlNodes + "</ComparisonRoot>";
        }
    }
}
