using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Options for <see cref="XmlDiff"/>.
    /// </summary>
    public class XmlDiffOptions
    {
        /// <summary>Gets or sets whether attributes are matched by name rather than by position.</summary>
        public bool IgnoreAttributeOrder { get; set; }

        /// <summary>Gets or sets whether whitespace-only text and leading/trailing whitespace are ignored.</summary>
        public bool StripWhitespace { get; set; }
    }

    /// <summary>
    /// One difference found by <see cref="XmlDiff"/>: where it is and what differs.
    /// </summary>
    public class XmlDiffNode
    {
        public XmlDiffNode(string xPath, string description)
        {
            XPath = xPath;
            Description = description;
        }

        public string XPath { get; private set; }

        public string Description { get; private set; }
    }

    /// <summary>
    /// Compares two XML documents node by node and lists their differences.
    /// </summary>
    public class XmlDiff
    {
        private readonly string _expectedXml;
        private readonly string _actualXml;
        private readonly List<XmlDiffNode> _diffNodeList = new List<XmlDiffNode>();
        private XmlDiffOptions _options;

        public XmlDiff(string expectedXml, string actualXml)
        {
            _expectedXml = expectedXml;
            _actualXml = actualXml;
        }

        /// <summary>Gets the differences found by the last <see cref="CompareDocuments"/>.</summary>
        public ICollection<XmlDiffNode> DiffNodeList
        {
            get { return _diffNodeList; }
        }

        /// <summary>
        /// Compares the documents; returns true when no difference was found.
        /// </summary>
        public bool CompareDocuments(XmlDiffOptions options)
        {
            _options = options ?? new XmlDiffOptions();
            _diffNodeList.Clear();

            var expected = Load(_expectedXml);
            var actual = Load(_actualXml);
            CompareElements(expected.DocumentElement, actual.DocumentElement, "/" + (expected.DocumentElement?.Name ?? string.Empty));

            return _diffNodeList.Count == 0;
        }

        private XmlDocument Load(string xml)
        {
            var document = new XmlDocument { PreserveWhitespace = !_options.StripWhitespace };
            document.LoadXml(xml);
            return document;
        }

        private void Add(string xPath, string format, params object[] args)
        {
            _diffNodeList.Add(new XmlDiffNode(xPath, string.Format(CultureInfo.CurrentCulture, format, args)));
        }

        private void CompareElements(XmlElement expected, XmlElement actual, string xPath)
        {
            if (expected == null || actual == null)
            {
                if (expected != actual)
                {
                    Add(xPath, "Element present in only one document");
                }
                return;
            }

            if (expected.Name != actual.Name)
            {
                Add(xPath, "Expected element '{0}' but found '{1}'", expected.Name, actual.Name);
                return;
            }

            CompareAttributes(expected, actual, xPath);

            var expectedChildren = Children(expected);
            var actualChildren = Children(actual);
            var count = Math.Max(expectedChildren.Count, actualChildren.Count);
            for (var i = 0; i < count; i++)
            {
                var e = i < expectedChildren.Count ? expectedChildren[i] : null;
                var a = i < actualChildren.Count ? actualChildren[i] : null;
                var childPath = ChildPath(xPath, e ?? a, expectedChildren.Concat(actualChildren), i);

                if (e == null)
                {
                    Add(childPath, "Unexpected node '{0}'", a.Name);
                }
                else if (a == null)
                {
                    Add(childPath, "Missing node '{0}'", e.Name);
                }
                else if (e.NodeType != a.NodeType)
                {
                    Add(childPath, "Expected a {0} node but found a {1} node", e.NodeType, a.NodeType);
                }
                else if (e is XmlElement)
                {
                    CompareElements((XmlElement)e, (XmlElement)a, childPath);
                }
                else if (Text(e) != Text(a))
                {
                    Add(childPath, "Expected value '{0}' but found '{1}'", Text(e), Text(a));
                }
            }
        }

        private void CompareAttributes(XmlElement expected, XmlElement actual, string xPath)
        {
            var expectedAttributes = expected.Attributes.Cast<XmlAttribute>().Where(x => !IsNamespaceDeclaration(x)).ToList();
            var actualAttributes = actual.Attributes.Cast<XmlAttribute>().Where(x => !IsNamespaceDeclaration(x)).ToList();

            if (_options.IgnoreAttributeOrder)
            {
                foreach (var attribute in expectedAttributes)
                {
                    var match = actualAttributes.FirstOrDefault(x => x.Name == attribute.Name);
                    if (match == null)
                    {
                        Add(xPath + "/@" + attribute.Name, "Missing attribute '{0}'", attribute.Name);
                    }
                    else if (match.Value != attribute.Value)
                    {
                        Add(xPath + "/@" + attribute.Name, "Expected value '{0}' but found '{1}'", attribute.Value, match.Value);
                    }
                }

                foreach (var attribute in actualAttributes.Where(x => expectedAttributes.All(e => e.Name != x.Name)))
                {
                    Add(xPath + "/@" + attribute.Name, "Unexpected attribute '{0}'", attribute.Name);
                }
                return;
            }

            var count = Math.Max(expectedAttributes.Count, actualAttributes.Count);
            for (var i = 0; i < count; i++)
            {
                var e = i < expectedAttributes.Count ? expectedAttributes[i] : null;
                var a = i < actualAttributes.Count ? actualAttributes[i] : null;
                if (e == null)
                {
                    Add(xPath + "/@" + a.Name, "Unexpected attribute '{0}'", a.Name);
                }
                else if (a == null)
                {
                    Add(xPath + "/@" + e.Name, "Missing attribute '{0}'", e.Name);
                }
                else if (e.Name != a.Name)
                {
                    Add(xPath + "/@" + e.Name, "Expected attribute '{0}' but found '{1}'", e.Name, a.Name);
                }
                else if (e.Value != a.Value)
                {
                    Add(xPath + "/@" + e.Name, "Expected value '{0}' but found '{1}'", e.Value, a.Value);
                }
            }
        }

        private static bool IsNamespaceDeclaration(XmlAttribute attribute)
        {
            return attribute.Name == "xmlns" || attribute.Prefix == "xmlns";
        }

        private List<XmlNode> Children(XmlElement element)
        {
            return element.ChildNodes.Cast<XmlNode>()
                .Where(x => x.NodeType != XmlNodeType.Comment && x.NodeType != XmlNodeType.ProcessingInstruction)
                .Where(x => !_options.StripWhitespace || !(x is XmlWhitespace || x is XmlSignificantWhitespace))
                .ToList();
        }

        private string Text(XmlNode node)
        {
            var value = node.Value ?? string.Empty;
            return _options.StripWhitespace ? value.Trim() : value;
        }

        private static string ChildPath(string parentPath, XmlNode node, IEnumerable<XmlNode> siblings, int index)
        {
            if (node is XmlElement)
            {
                return parentPath + "/" + node.Name + "[" + (index + 1).ToString(CultureInfo.InvariantCulture) + "]";
            }
            return parentPath + "/text()";
        }
    }
}
