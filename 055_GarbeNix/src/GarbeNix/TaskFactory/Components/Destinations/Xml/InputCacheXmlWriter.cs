/*
 * Turns an XML template into an output XML stream, filling element text and attributes from row
 * data and from a variables dictionary. The constructor parses the template and folds
 * TFMappingGroup and TFMappingAttribute child elements into attributes on their parents, so later
 * passes only look at attributes and leaf text. StartWriter opens the root, each Write walks the
 * template's top-level children and sends each to the group, complex or simple writer, and
 * FinishWriter closes what is still open and then the root, so calls must come in that order. Leaf
 * text "#n" maps through the lineage dictionary to a column name given to the provider, while
 * "@@name" reads a variable. The _partOfStructure flag and the _writtenStructure dictionary live
 * across all calls and decide which elements are opened, written once, or left open for
 * FinishWriter.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.Xml;

namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    public class InputCacheXmlWriter : IInputCacheWriter
    {
        /// <summary>
        /// A group child element becomes an attribute with this name. WriteAttributesWithMapping
        /// leaves out any attribute whose name starts with the "TFMapping" prefix.
        /// </summary>
        private const string XmlStructure = "TFMappingGroup";
        private const string XmlMapping = "TFMapping";
        private const string XmlMappingAttr = "TFMappingAttribute";

        internal readonly XmlWriter output;
        /// <summary>
        /// Maps a lineage id, the digits after '#', to the column name that is handed to the
        /// provider's GetData.
        /// </summary>
        internal readonly Dictionary<int, string> columnLineage;
        /// <summary>
        /// Variable values by key. GetVariableValue returns empty for a missing key and otherwise
        /// the value's ToString.
        /// </summary>
        internal readonly Dictionary<string, object> variables;

        /// <summary>
        /// Holds the template after PareXmlIntoMapFormat has rewritten it. Every Write walks it
        /// again from the root's children.
        /// </summary>
        internal XDocument document;

        private readonly Regex _regexEvaluate;
        private readonly Regex _regexVariables;
        /// <summary>
        /// Set by WriteMapElement and not reset anywhere in this class. Once any group has been
        /// written, every later element takes the in-group branches of WriteElementWithData,
        /// CeaseAndDesist and WriteComplexElement.
        /// </summary>
        private bool _partOfStructure;
        /// <summary>
        /// Keyed by template element. True means opened by CeaseAndDesist outside a group and still
        /// open; false means written once as a leaf or already closed. CloseWrittenStructure ends
        /// each entry that is still true.
        /// </summary>
        private Dictionary<XElement, bool> _writtenStructure = new Dictionary<XElement, bool>();

        public InputCacheXmlWriter(XmlWriter writer, Dictionary<int, string> columnLineageIds,
            string xmlContents, Dictionary<string, object> variables)
        {
            if (writer == null) throw new ArgumentNullException("writer");
            if (columnLineageIds == null) throw new ArgumentNullException("columnLineageIds");
            if (xmlContents == null) throw new ArgumentNullException("xmlContents");
            if (variables == null) throw new ArgumentNullException("variables");
            output = writer;
            columnLineage = columnLineageIds;
            this.variables = variables;
            // '#' followed by digits anywhere in a value marks a column mapping. "@@" plus
            // letters, digits, underscores or colons names a variable, which is captured in group
            // 1.
            _regexEvaluate = new Regex(@"#[0-9]+");
            _regexVariables = new Regex(@"@@([a-zA-Z0-9_:]+)");

            // Inline DTDs are parsed, but with no resolver nothing outside the string is loaded.
            // Entity expansion is capped at ten million characters, and whitespace-only text is
            // dropped so it does not count as element content.
            var settings = new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Parse,
                IgnoreWhitespace = true,
                MaxCharactersFromEntities = 10000000,
                XmlResolver = null
            };
            using (var reader = XmlReader.Create(new StringReader(xmlContents), settings))
            {
                document = PareXmlIntoMapFormat(XDocument.Load(reader));
            }
        }

        /// <summary>
        /// Must run before any Write, and the root stays open until FinishWriter. Root attributes
        /// are resolved with no provider; variable mappings are filled from the variables
        /// dictionary.
        /// </summary>
        public void StartWriter()
        {
            var root = document.Root;
            output.WriteStartElement(root.Name.LocalName, root.Name.NamespaceName);
            WriteAttributesWithMapping(document.Root, null);
        }

        private void WriteAttributesWithMapping(XElement xElement, IInputCacheDataProvider provider)
        {
            // Skips attributes whose name begins with "TFMapping" (case-insensitive), such as the
            // group attribute, and any namespace declaration. The rest are written only if they
            // carry a mapping.
            foreach (
                var attribute in
                    xElement.Attributes()
                        .Where(a => !a.Name.ToString().StartsWith(XmlMapping, StringComparison.CurrentCultureIgnoreCase)))
            {
                if (!attribute.Name.ToString().Contains("xmlns"))
                {
                    var mapData = ParseSingleMappedEntry(attribute);
                    if (mapData != null)
                    {
                        WriteMapping(provider, mapData, attribute);
                    }
                }
            }
        }

        private MappingData ParseSingleMappedEntry(XAttribute attribute)
        {
            if (attribute != null)
            {
                if (!String.IsNullOrEmpty(attribute.Value))
                {
                    if (_regexEvaluate.IsMatch(attribute.Value))
                        return ParseEvaluateData(attribute);
                }
                if (!String.IsNullOrEmpty(attribute.Value))
                {
                    var matches = _regexVariables.Matches(attribute.Value);
                    if (matches.Count > 0)
                    {
                        return ParseVariableData(attribute, matches);
                    }
                }
            }
            return null;
        }

        private static MappingData ParseVariableData(XAttribute attribute, MatchCollection matches)
        {
            if (attribute.Value.Contains('|'))
            {
                var split = attribute.Value.Split('|');
                return new MappingData
                {
                    Mapping = matches[0].Groups[1].Value,
                    MappingType = MappingData.MappingTypeEnum.Variable,
                    DefaultValue = split[2],
                    FixedValue = split[3],
                    UseValue = split[1]
                };
            }
            return new MappingData
            {
                Mapping = matches[0].Groups[1].Value,
                MappingType = MappingData.MappingTypeEnum.Variable
            };
        }

        /// <summary>
        /// In the piped form only the first segment is converted, so "#7|u|d|f" evaluates "#7". The
        /// converted text must be only '#' and digits, or Convert.ToInt32 throws FormatException.
        /// </summary>
        private MappingData ParseEvaluateData(XAttribute attribute)
        {
            if (!attribute.Value.Contains('|'))
            {
                return new MappingData
                {
                    Mapping = GetEvaluatedValue(attribute.Value),
                    MappingType = MappingData.MappingTypeEnum.Data
                };
            }
            var split = attribute.Value.Split('|');
            return new MappingData
            {
                Mapping = GetEvaluatedValue(split[0]),
                MappingType = MappingData.MappingTypeEnum.Data,
                DefaultValue = split[2],
                FixedValue = split[3],
                UseValue = split[1]
            };
        }

        internal string GetVariableValue(string variableKey)
        {
            if (!variables.ContainsKey(variableKey)
                )
            {
                return string.Empty;
            }
            return variables[variableKey].ToString();
        }

        /// <summary>
        /// Strips every '#' and looks the number up: with columnLineage {7: "Price"}, "#7" gives
        /// "Price". An unknown id throws KeyNotFoundException, which WriteComplexElement and
        /// WriteSimpleElement rethrow with the element name. Empty input is returned unchanged.
        /// </summary>
        private string GetEvaluatedValue(string value)
        {
            if (columnLineage == null)
            {
                return value;
            }
            if (!string.IsNullOrEmpty(value))
            {
                var lineageId = Convert.ToInt32(value.Replace("#", string.Empty), CultureInfo.InvariantCulture);
                if (!columnLineage.ContainsKey(lineageId))
                {
                    throw new KeyNotFoundException(
                        string.Format(CultureInfo.InvariantCulture,
                            "Could not find lineage id {0} in the input columns.", lineageId));
                }
                return columnLineage[lineageId];
            }
            return value;
        }


        /// <summary>
        /// Despite the name, this checks only the element's own attributes for the group attribute
        /// added by ParseStructureMarkup, not its descendants.
        /// </summary>
        private bool HasAttributesInSubTree(XElement xElement)
        {
            if (xElement != null)
                return xElement.Attributes().FirstOrDefault(a => a.Name.ToString() == XmlStructure) != null;
            return false;
        }

        /// <summary>
        /// True when any direct child is a group element. WriteComplexElement uses this to leave a
        /// recorded parent open for CloseWrittenStructure.
        /// </summary>
        private bool XSubTreeContainsStructure(XElement xElement)
        {
            return xElement.Elements().Any(HasAttributesInSubTree);
        }

        /// <summary>
        /// Returns null when the group attribute is missing or empty, and WriteMapElement then
        /// writes nothing.
        /// </summary>
        private static MappingData GetStructureMap(XElement xElement)
        {
            if (xElement != null)
            {
                var mapping = xElement.Attributes()
                    .Where(a => a.Name.ToString() == XmlStructure)
                    .Select(a => a.Value).FirstOrDefault();
                if (!string.IsNullOrEmpty(mapping))
                {
                    return new MappingData {Mapping = mapping, MappingType = MappingData.MappingTypeEnum.Data};
                }
            }
            return null;
        }

        private XDocument PareXmlIntoMapFormat(XDocument xDoc)
        {
            ParseStructureMarkup(xDoc.Root);
            return xDoc;
        }

        /// <summary>
        /// Example:
        /// &lt;Order&gt;&lt;TFMappingGroup&gt;Lines&lt;/TFMappingGroup&gt;&lt;TFMappingAttribute
        /// MappingName="id" DefaultValue="0"&gt;#4&lt;/TFMappingAttribute&gt;&lt;/Order&gt; becomes
        /// &lt;Order TFMappingGroup="Lines" id="#4||0|"&gt;. Only the first group child is folded;
        /// any further group children stay as elements.
        /// </summary>
        private void ParseStructureMarkup(XElement xElement)
        {
            var structElements = xElement.Elements();
            var firstOrDefault = structElements.FirstOrDefault(a => a.Name.LocalName.ToString() == XmlStructure);
            if (firstOrDefault != null)
            {
                xElement.SetAttributeValue(XName.Get(XmlStructure), firstOrDefault.Value);
                firstOrDefault.Remove();
            }
            // ToList is needed because the loop removes elements from the sequence it walks. Each
            // such element must have a MappingName attribute, or reading its Value throws.
            foreach (
                var mapablePropertyElement in
                    xElement.Elements().Where(a => a.Name.LocalName.ToString() == XmlMappingAttr).ToList())
            {
                var propertyValue = mapablePropertyElement.Value + "|";
                propertyValue += GetAttributeValue(mapablePropertyElement.Attributes(), "UseValue") + "|";
                propertyValue += GetAttributeValue(mapablePropertyElement.Attributes(), "DefaultValue") + "|";
                propertyValue += GetAttributeValue(mapablePropertyElement.Attributes(), "FixedValue");
                xElement.SetAttributeValue(XName.Get(mapablePropertyElement.Attribute("MappingName").Value),
                    propertyValue);
                mapablePropertyElement.Remove();
            }
            // Runs after the removals above. Children without child elements are skipped because
            // they have nothing to fold.
            foreach (var element in xElement.Elements().Where(a => a.HasElements))
            {
                ParseStructureMarkup(element);
            }
        }

        private static string GetAttributeValue(IEnumerable<XAttribute> attributes, string attributeName)
        {
            var attribute = attributes.FirstOrDefault(a => a.Name == attributeName);
            return attribute == null ? String.Empty : attribute.Value;
        }

        /// <summary>
        /// Dispatches each top-level template child by its shape. Every call reads afresh from the
        /// given provider but shares the flag and dictionary with earlier calls.
        /// </summary>
        public void Write(IInputCacheDataProvider provider)
        {
            foreach (var element in document.Root.Elements())
            {
                if (HasAttributesInSubTree(element))
                    WriteMapElement(element, provider);
                else if (element.HasElements)
                    WriteComplexElement(element, provider);
                else
                    WriteSimpleElement(element, provider);
            }
        }

        /// <summary>
        /// Writes one copy of the element for each successful MoveNext on the group name. Each
        /// copy's attributes and children are resolved at the provider's current position, and a
        /// provider that returns false at once leaves no output. Nested groups call back in with
        /// the same provider.
        /// </summary>
        private void WriteMapElement(XElement element, IInputCacheDataProvider dataProvider)
        {
            var mapData = GetStructureMap(element);
            if (mapData == null)
            {
                return;
            }
            _partOfStructure = true;

            while (dataProvider.MoveNext(mapData.Mapping))
            {
                if (String.IsNullOrEmpty(element.Name.Namespace.NamespaceName))
                {
                    output.WriteStartElement(element.Name.LocalName);
                }
                else
                {
                    output.WriteStartElement(element.Name.LocalName, element.Name.Namespace.NamespaceName);
                }
                WriteAttributesWithMapping(element, dataProvider);
                foreach (var xElement in element.Elements())
                {
                    if (HasAttributesInSubTree(xElement))
                        WriteMapElement(xElement, dataProvider);
                    else if (xElement.HasElements)
                        WriteComplexElement(xElement, dataProvider);
                    else
                        WriteSimpleElement(xElement, dataProvider);
                }
                output.WriteEndElement();
            }
        }


        private string HandleData(XElement xElement, IInputCacheDataProvider dataProvider)
        {
            var value = GetElementValue(xElement);
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }

            var temp = value.StartsWith("@@", StringComparison.OrdinalIgnoreCase)
                ? GetVariableValue(value.Replace("@@", string.Empty))
                : dataProvider.GetData(value);

            if (string.IsNullOrEmpty(temp))
            {
                var defaultValue = GetAttributeValue(xElement.Attributes(), "DefaultValue");
                if (!string.IsNullOrEmpty(defaultValue))
                {
                    temp = defaultValue;
                }
            }
            return temp;
        }

        /// <summary>
        /// Ends only entries still marked true, in the dictionary's enumeration order.
        /// </summary>
        private void CloseWrittenStructure()
        {
            foreach (var t in _writtenStructure.Where(a => a.Value))
            {
                output.WriteEndElement();
            }
        }


        /// <summary>
        /// Looks only at the element's own TFREQUIRED attribute, which must be exactly "True".
        /// </summary>
        private bool RequiredAttrInSubTree(XElement xElement)
        {
            var requiredAttr = xElement.Attributes().FirstOrDefault(a => a.Name == "TFREQUIRED");
            if (requiredAttr != null)
            {
                return requiredAttr.Value == "True";
            }
            return false;
        }

        private void WriteComplexElement(XElement xElement, IInputCacheDataProvider dataProvider)
        {
            // Tracks whether xElement's start tag is written. The tag is opened lazily, by mapped
            // attributes, by the first child with data, or ahead of a nested child whose template
            // holds a mapping, so an element with nothing to write leaves no tags.
            var elementHasNoChildrenWithAttributesCauseRequired = WriteAttributesWithContexts(xElement, dataProvider);

            foreach (var i in xElement.Elements())
            {
                string childData = string.Empty;
                try
                {
                    childData = HandleData(i, dataProvider);
                }
                catch (KeyNotFoundException ex)
                {
                    throw new KeyNotFoundException(
                        string.Format(CultureInfo.InvariantCulture,
                            "{0}. Element name: '{1}'. This might happen if the metadata hasn't been refreshed after changing the name of a column upstream.",
                            ex.Message, i.Name));
                }
                // A child is written when it has data or is marked required, and a required child
                // with no data becomes an empty element. The parent is opened first through
                // CeaseAndDesist.
                if (!string.IsNullOrEmpty(childData) || RequiredAttrInSubTree(i))
                {
                    if (childData == null)
                        childData = string.Empty;

                    if (!elementHasNoChildrenWithAttributesCauseRequired)
                        elementHasNoChildrenWithAttributesCauseRequired = CeaseAndDesist(xElement);

                    WriteElementWithData(i, childData);
                }

                // XElementInSubTreeStructureCausesRequired looks at template text, not provider
                // data. The parent is therefore opened whenever any descendant carries a mapping,
                // even if that mapping later yields nothing.
                if (i.HasElements || HasAttributesInSubTree(i))
                {
                    if (!elementHasNoChildrenWithAttributesCauseRequired)
                    {
                        if (XElementInSubTreeStructureCausesRequired(xElement))
                        {
                            elementHasNoChildrenWithAttributesCauseRequired = CeaseAndDesist(xElement);
                        }
                    }

                    if (HasAttributesInSubTree(i))
                    {
                        WriteMapElement(i, dataProvider);
                    }
                    else
                    {
                        WriteComplexElement(i, dataProvider);
                    }
                }
            }

            // Inside a group, an element that was opened but never recorded is closed here before
            // returning. Recorded elements fall through.
            if (elementHasNoChildrenWithAttributesCauseRequired && _partOfStructure)
            {
                if (!_writtenStructure.ContainsKey(xElement))
                {
                    output.WriteEndElement();
                    return;
                }
            }
            // Outside a group, a recorded parent is closed here. Its entry is then marked
            // closed so CloseWrittenStructure does not close it again.
            if (elementHasNoChildrenWithAttributesCauseRequired &&
                !XSubTreeContainsStructure(xElement))
            {
                if (_writtenStructure.ContainsKey(xElement))
                {
                    output.WriteEndElement();
                    _writtenStructure[xElement] = false;
                }
            }
        }


        /// <summary>
        /// Outside a group, a leaf is recorded as false on its first write and skipped on later
        /// calls, so it appears at most once across all Write calls. Inside a group nothing is
        /// recorded, and the leaf is written on each pass unless it was recorded earlier. Only text
        /// is written, not the child's attributes.
        /// </summary>
        private void WriteElementWithData(XElement xElement, string data)
        {
            if (!_partOfStructure)
            {
                if (!_writtenStructure.ContainsKey(xElement))
                {
                    _writtenStructure.Add(xElement, false);
                    if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
                    {
                        output.WriteStartElement(xElement.Name.LocalName);
                    }
                    else
                    {
                        output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
                    }
                    output.WriteString(data);
                    output.WriteEndElement();
                    return;
                }
            }
            if (_partOfStructure)
            {
                if (!_writtenStructure.ContainsKey(xElement))
                {
                    if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
                    {
                        output.WriteStartElement(xElement.Name.LocalName);
                    }
                    else
                    {
                        output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
                    }
                    output.WriteString(data);
                    output.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Opens xElement's start tag and returns true, or returns false if the element is already
        /// recorded. Outside a group it is recorded as true, leaving its close to
        /// WriteComplexElement or CloseWrittenStructure. Inside a group it is not recorded, so
        /// WriteComplexElement closes it before returning.
        /// </summary>
        private bool CeaseAndDesist(XElement xElement)
        {
            if (!_partOfStructure)
            {
                if (!_writtenStructure.ContainsKey(xElement))
                {
                    _writtenStructure.Add(xElement, true);
                    if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
                    {
                        output.WriteStartElement(xElement.Name.LocalName);
                    }
                    else
                    {
                        output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
                    }
                    return true;
                }
            }

            if (!_partOfStructure)
                return false;

            if (_writtenStructure.ContainsKey(xElement))
                return false;

            if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
            {
                output.WriteStartElement(xElement.Name.LocalName);
            }
            else
            {
                output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
            }
            return true;
        }

        /// <summary>
        /// Depth-first search over template text that returns true at the first leaf whose text
        /// resolves to a non-empty value. Elements with children give empty from GetElementValue
        /// and are searched instead. It can throw the same exceptions as GetEvaluatedValue.
        /// </summary>
        private bool XElementInSubTreeStructureCausesRequired(XElement xElement)
        {
            foreach (XElement variableElement in xElement.Elements())
            {
                if (!string.IsNullOrEmpty(GetElementValue(variableElement)))
                    return true;

                if (variableElement.HasElements && XElementInSubTreeStructureCausesRequired(variableElement))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Example: &lt;Name&gt;#5&lt;/Name&gt; with lineage {5: "CustName"}, and a provider
        /// returning "Bob" for "CustName", writes &lt;Name&gt;Bob&lt;/Name&gt;. With no data, no
        /// mapped attributes and no TFREQUIRED="True", nothing is written.
        /// </summary>
        private void WriteSimpleElement(XElement xElement, IInputCacheDataProvider dataProvider)
        {
            var elementHasNoChildrenWithAttributesCauseRequired = WriteAttributesWithContexts(xElement, dataProvider);
            var elementData = string.Empty;
            try
            {
                elementData = HandleData(xElement, dataProvider);
            }
            catch (KeyNotFoundException ex)
            {
                throw new KeyNotFoundException(
                    string.Format(CultureInfo.InvariantCulture,
                        "{0}. Mapped element name: '{1}'. This might happen if the metadata hasn't been refreshed after changing the name of a column upstream.",
                        ex.Message, xElement.Name));
            }

            if (!string.IsNullOrEmpty(elementData) || RequiredAttrInSubTree(xElement))
            {
                if (elementData == null)
                    elementData = string.Empty;

                if (!elementHasNoChildrenWithAttributesCauseRequired)
                {
                    if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
                    {
                        output.WriteStartElement(xElement.Name.LocalName);
                    }
                    else
                    {
                        output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
                    }
                    elementHasNoChildrenWithAttributesCauseRequired = true;
                }
                output.WriteString(elementData);
            }
            // Closes the element whenever it was opened, whether by mapped attributes or by data.
            if (elementHasNoChildrenWithAttributesCauseRequired)
            {
                output.WriteEndElement();
            }
        }

        /// <summary>
        /// Returns empty for empty text or an element with children, because Value then joins all
        /// descendant text. "@@" text is returned raw for HandleData to resolve. Other text must be
        /// a "#n" reference and is turned into a column name.
        /// </summary>
        private string GetElementValue(XElement xElement)
        {
            var value = string.Empty;
            if (!string.IsNullOrEmpty(xElement.Value))
            {
                if (!xElement.HasElements)
                {
                    value = xElement.Value.StartsWith("@@", StringComparison.OrdinalIgnoreCase)
                        ? xElement.Value
                        : GetEvaluatedValue(xElement.Value);
                }
            }
            return value;
        }


        /// <summary>
        /// Opens the element just before its first mapped attribute, since XmlWriter accepts
        /// attributes only right after a start tag, and returns whether it did so. Unmapped
        /// attributes and values exactly "TFREQUIRED" are skipped. Unlike
        /// WriteAttributesWithMapping, names are not filtered here.
        /// </summary>
        private bool WriteAttributesWithContexts(XElement xElement, IInputCacheDataProvider dataProvider)
        {
            var elementHasNoChildrenWithAttributesCauseRequired = false;
            foreach (
                var attribute in
                    xElement.Attributes())
            {
                var mapData = ParseSingleMappedEntry(attribute);
                var requiredFlag = (attribute.Value == "TFREQUIRED");
                if (mapData == null || requiredFlag)
                {
                    continue;
                }
                if (!elementHasNoChildrenWithAttributesCauseRequired)
                {
                    if (String.IsNullOrEmpty(xElement.Name.Namespace.NamespaceName))
                    {
                        output.WriteStartElement(xElement.Name.LocalName);
                    }
                    else
                    {
                        output.WriteStartElement(xElement.Name.LocalName, xElement.Name.Namespace.NamespaceName);
                    }
                    elementHasNoChildrenWithAttributesCauseRequired = true;
                }

                WriteMapping(dataProvider, mapData, attribute);
            }
            return elementHasNoChildrenWithAttributesCauseRequired;
        }

        /// <summary>
        /// The default is used only when the value is null, which only GetData can return, because
        /// GetVariableValue returns empty instead. An empty value with a default writes nothing.
        /// The attribute is written under its local name with no namespace.
        /// </summary>
        private void WriteMapping(IInputCacheDataProvider dataProvider, MappingData mapData, XAttribute attribute)
        {
            var value = mapData.MappingType == MappingData.MappingTypeEnum.Data
                ? dataProvider.GetData(mapData.Mapping)
                : GetVariableValue(mapData.Mapping);

            if (!string.IsNullOrEmpty(mapData.DefaultValue) && value == null)
            {
                output.WriteStartAttribute(attribute.Name.LocalName);
                output.WriteString(mapData.DefaultValue);
                output.WriteEndAttribute();
            }
            else if (!string.IsNullOrEmpty(value))
            {
                output.WriteStartAttribute(attribute.Name.LocalName);
                output.WriteString(value);
                output.WriteEndAttribute();
            }
        }

        /// <summary>
        /// Closes every element still recorded as open, then the root opened by StartWriter, then
        /// flushes. It must be the last call.
        /// </summary>
        public void FinishWriter()
        {
            CloseWrittenStructure();
            output.WriteEndElement();
            output.Flush();
        }
    }
}
