/*
 * Renders an XML template into the output writer, filling placeholders with row data from an
 * IInputCacheDataProvider and with variable values. In the template, an attribute value or leaf
 * text of the form "#n" names an input column by lineage id. "@@name" names a variable. A
 * TFMappingGroup marker makes an element repeat once per row that provider.MoveNext yields for
 * that group. The constructor first folds TFMappingGroup and TFMappingAttribute child elements
 * into attributes, with pipe-separated extra values. Callers must use StartWriter, then Write,
 * then FinishWriter, because the root and some containers opened early are closed only at the end.
 * _hasHitFirstGroupMapping and _beforeFirstGroupMappingElements make elements output before the
 * first group appear only once.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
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
        internal readonly XmlWriter _writer;
        /// <summary>
        /// Maps a lineage id number to an input column name; GetColumnNameFromLineageId throws when
        /// an id is absent.
        /// </summary>
        internal readonly Dictionary<int,string> _columnLineageIds;
        internal readonly Dictionary<string, object> _variables;
        internal XDocument _doc;
        /// <summary>
        /// Matches '#' followed by digits anywhere in a value, marking a column reference such as
        /// "#42".
        /// </summary>
        readonly Regex _sourceMappingRegEx;
        readonly Regex _variablesMappingRegEx;
        private const string Tfmappinggroup = "TFMappingGroup";
        /// <summary>
        /// Used as a case-insensitive prefix in ProcessElementAttributes, so it also excludes the
        /// TFMappingGroup and TFMappingAttribute names.
        /// </summary>
        private const string Tfmapping = "TFMapping";
        private const string Tfmappingattribute = "TFMappingAttribute";
        /// <summary>
        /// Set by WriteGroup when the first group is reached and never reset. It switches
        /// WriteChildElement and WriteChildElementStart from tracked to untracked output.
        /// </summary>
        private bool _hasHitFirstGroupMapping;

        /// <summary>
        /// Holds template elements output before the first group. True means the start tag is still
        /// open and FinishWriter must close it; false means it was already closed.
        /// WriteChildElement and WriteChildElementStart skip any element already present here.
        /// </summary>
        private Dictionary<XElement, bool> _beforeFirstGroupMappingElements = new Dictionary<XElement, bool>();


        /// <summary>
        /// Rejects null arguments with ArgumentNullException. It parses the template
        /// (XDocument.Parse throws XmlException on malformed text) and converts its mapping markers
        /// once, so every later write works on the rewritten document.
        /// </summary>
        public InputCacheXmlWriter(XmlWriter writer, Dictionary<int,string> columnLineageIds, string xmlContents, Dictionary<string, object> variables)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }
            if (columnLineageIds == null)
            {
                throw new ArgumentNullException("columnLineageIds");
            }
            if (xmlContents == null)
            {
                throw new ArgumentNullException("xmlContents");
            }
            if (variables == null)
            {
                throw new ArgumentNullException("variables");
            }
            
            
            _writer = writer;
            _columnLineageIds = columnLineageIds;
            _variables = variables;
            _sourceMappingRegEx = new Regex(@"#[0-9]+");
            _variablesMappingRegEx = new Regex(@"@@([a-zA-Z0-9_:]+)");
            
            _doc = ConvertMappingsXml(XDocument.Parse(xmlContents));
            
            
            

        }

        /// <summary>
        /// Opens the root element with its namespace and writes the root's mapped attributes. The
        /// root stays open until FinishWriter, so this must be called before Write.
        /// </summary>
        public void StartWriter()
        {
            var root = _doc.Root;

            _writer.WriteStartElement(root.Name.LocalName, root.Name.NamespaceName);

            ProcessElementAttributes(_doc.Root, null);
        }

        private void ProcessElementAttributes(XElement element, IInputCacheDataProvider cacheProvider)
        {
            foreach (var child in element.Attributes().Where(a => !a.Name.ToString().StartsWith(Tfmapping, StringComparison.CurrentCultureIgnoreCase)))
            {
                if (child.Name.ToString().Contains("xmlns"))
                {
                    continue;
                }

                var mapping = GetSourceMapping(child);

                if (mapping == null)
                {
                    continue;
                }

               WriteAttributeValue(cacheProvider, mapping, child);
            }
        }

        private MappingData GetSourceMapping(XAttribute source)
        {
            if (source != null)
            {
                if (!String.IsNullOrEmpty(source.Value) && _sourceMappingRegEx.IsMatch(source.Value))
                {
                   return GetSourceMappingFromColumn(source);
                }
                else if (!String.IsNullOrEmpty(source.Value))
                {

                    var matchCollection = _variablesMappingRegEx.Matches(source.Value);
                  
                    if (matchCollection.Count > 0)
                    {
                        return GetSourceMappingFromVariable(source, matchCollection);
                    }

                }
            }
            return null;


        }

        private static MappingData GetSourceMappingFromVariable(XAttribute source, MatchCollection matches)
        {
            if (source.Value.Contains('|'))
            {
                string[] values = source.Value.Split('|');

                return new MappingData()
                {
                    Mapping = matches[0].Groups[1].Value,
                    MappingType = MappingData.MappingTypeEnum.Variable,
                    DefaultValue = values[2],
                    FixedValue = values[3],
                    UseValue = values[1]
                };
            }
            return new MappingData()
            {
                Mapping = matches[0].Groups[1].Value,
                MappingType = MappingData.MappingTypeEnum.Variable
            };
        }

        /// <summary>
        /// Without a pipe, the whole value is the lineage id. With one, part 0 is the id and parts
        /// 1 to 3 are UseValue, DefaultValue and FixedValue. For example, "#12||N/A|" gives
        /// DefaultValue "N/A".
        /// </summary>
        private MappingData GetSourceMappingFromColumn(XAttribute source)
        {
            if (!source.Value.Contains('|'))
            {
                return new MappingData()
                {
                    Mapping = GetColumnNameFromLineageId(source.Value),
                    MappingType = MappingData.MappingTypeEnum.Data
                };
            }

            string[] valuesForAttribute = source.Value.Split('|');

            return new MappingData()
            {
                Mapping = GetColumnNameFromLineageId(valuesForAttribute[0]),
                MappingType = MappingData.MappingTypeEnum.Data,
                DefaultValue = valuesForAttribute[2],
                FixedValue = valuesForAttribute[3],
                UseValue = valuesForAttribute[1]
            };
        }

        /// <summary>
        /// Returns an empty string for an unknown name rather than throwing, so a missing variable
        /// behaves like an empty value.
        /// </summary>
        internal string GetVariableValue(string variableName)
        {
            if (!_variables.ContainsKey(variableName))
            {
                return string.Empty;
            }

            return _variables[variableName].ToString();
        }

        /// <summary>
        /// Removes every '#' and parses the rest as an invariant-culture integer, so "#42" looks up
        /// key 42. Non-numeric text makes Convert.ToInt32 throw FormatException, an unknown id
        /// throws KeyNotFoundException, and an empty string is returned unchanged.
        /// </summary>
        private string GetColumnNameFromLineageId(string lineageId)
        {
            if (_columnLineageIds == null)
            {
                return lineageId;
            }

            if (!String.IsNullOrEmpty(lineageId))
            {
                var lId = Convert.ToInt32(lineageId.Replace("#", string.Empty), CultureInfo.InvariantCulture);

                if (!_columnLineageIds.ContainsKey(lId))
                {
                    throw new KeyNotFoundException(String.Format(CultureInfo.InvariantCulture,"Could not find lineage id {0} in the input columns.", lId));
                }

                return _columnLineageIds[lId];
            }
            return lineageId;

        }

        /// <summary>
        /// Matches only an attribute whose full name is exactly TFMappingGroup, so a namespaced one
        /// is ignored; null yields false.
        /// </summary>
        private bool HasGroupMapping(XElement source)
        {
            return source != null && source.Attributes().FirstOrDefault(a => a.Name.ToString() == Tfmappinggroup) != null;

        }

        private bool DoesElementAnyChildElementsHaveGroupMapping(XElement source)
        {
            return source.Elements().Any(HasGroupMapping);
        }

        /// <summary>
        /// An empty group value returns null, which makes WriteGroup skip the element and all its
        /// children.
        /// </summary>
        private static MappingData GetSourceGroupMapping(XElement source)
        {
            if (source != null)
            {
                string value =
                    source.Attributes().Where(a => a.Name.ToString() == Tfmappinggroup).Select(a => a.Value).
                        FirstOrDefault();
                if (!String.IsNullOrEmpty(value))
                {
                    return new MappingData() {Mapping = value, MappingType = MappingData.MappingTypeEnum.Data};
                }

            }

            return null;

        }

        private XDocument ConvertMappingsXml(XDocument doc)
        {
            ConvertMappingsForElement(doc.Root);

            return doc;
        }

        /// <summary>
        /// Rewrites the template in place. The first TFMappingGroup child element becomes a
        /// TFMappingGroup attribute. Each TFMappingAttribute child becomes an attribute named by
        /// its MappingName attribute, which must be present.
        /// </summary>
        private void ConvertMappingsForElement(XElement element)
        {
            var mappingGroupNode = element.Elements().Where(a => a.Name.LocalName.ToString() == Tfmappinggroup).FirstOrDefault();

            if (mappingGroupNode != null)
            {
                element.SetAttributeValue(Tfmappinggroup, mappingGroupNode.Value);
                mappingGroupNode.Remove();
            }

            // ToList takes a snapshot, since children are removed inside the loop.
            foreach (var child in element.Elements().Where(a => a.Name.LocalName.ToString() == Tfmappingattribute).ToList())
            {
                // Builds "value|UseValue|DefaultValue|FixedValue" with missing parts left empty,
                // always four parts. For example, text "#5" with only DefaultValue="0" becomes
                // "#5||0|".
                string attributeValue = child.Value + "|";

                attributeValue += GetValueFromAttribute(child.Attributes(), "UseValue") + "|";
                attributeValue += GetValueFromAttribute(child.Attributes(), "DefaultValue") + "|";
                attributeValue += GetValueFromAttribute(child.Attributes(), "FixedValue");

                element.SetAttributeValue(child.Attribute("MappingName").Value, attributeValue);

                child.Remove();
            }

            // Only elements with children can hold markers, so leaves need no visit.
            foreach (var child in element.Elements().Where(el => el.HasElements))
            {
                ConvertMappingsForElement(child);
            }

        }

        private static string GetValueFromAttribute(IEnumerable<XAttribute> attributes, string attributeName)
        {
            var attrib = attributes.FirstOrDefault(x => x.Name == attributeName);
           
           if (attrib == null)
            {
                return string.Empty;
            }


            return attrib.Value;
        }


     


        /// <summary>
        /// Dispatches each top-level template element: group markers repeat per row, containers
        /// recurse and other leaves are written once per call.
        /// </summary>
        public void Write(IInputCacheDataProvider provider)
        {
            
            foreach (var child in _doc.Root.Elements())
            {
                if (HasGroupMapping(child))
                {
                    WriteGroup(child, provider);
                }
                else if (child.HasElements)
                {
                    WriteElementWithChildren(child, provider);
                }

                else
                {
                    WriteElement(child, provider);
                }

               
            }
        }


        /// <summary>
        /// Repeats the element once for each true MoveNext on the group name, writing attributes
        /// and children against the current row. If MoveNext is false at once, nothing is output
        /// for this element.
        /// </summary>
        private void WriteGroup(XElement group, IInputCacheDataProvider provider)
        {
              

            var mapping = GetSourceGroupMapping(group);

            if (mapping == null)
            {
                return;
            }
          
         
            // Set before the loop, so everything written after this point is treated as
            // after-the-first-group output, even when no rows follow.
            _hasHitFirstGroupMapping = true;

            while (provider.MoveNext(mapping.Mapping))
            {

                if (string.IsNullOrEmpty(group.Name.Namespace.NamespaceName))
                {
                    _writer.WriteStartElement(group.Name.LocalName);
                }
                else
                {
                    _writer.WriteStartElement(group.Name.LocalName, group.Name.Namespace.NamespaceName);
                }


                // TFMappingGroup itself is dropped by the TFMapping prefix filter.
                ProcessElementAttributes(group, provider);

                foreach (var child in group.Elements())
                {

                    if (HasGroupMapping(child))
                    {
                        WriteGroup(child, provider);
                    }
                    else if (child.HasElements)
                    {
                        WriteElementWithChildren(child, provider);
                    }
                    else
                    {
                        WriteElement(child, provider);
                    }
                }



                _writer.WriteEndElement();

            }

        }

        /// <summary>
        /// Resolves a leaf's mapping. "@@" text reads a variable (with all "@@" removed); anything
        /// else is a column name read through provider.GetData. A null or empty result falls back
        /// to the element's DefaultValue attribute, so text "#7" with DefaultValue="none" outputs
        /// "none" when the column is empty. Elements with children, or with no text, return empty.
        /// </summary>
        private string GetElementValue(XElement el, IInputCacheDataProvider provider)
        {

           var mapping = GetCurrentMapping(el);

                if (string.IsNullOrEmpty(mapping))
                {
                    return string.Empty;
                }

                var value = mapping.StartsWith("@@", StringComparison.OrdinalIgnoreCase) ? GetVariableValue(mapping.Replace("@@", string.Empty)) : provider.GetData(mapping);
                if (string.IsNullOrEmpty(value))
                {

                    string defaultValue = GetValueFromAttribute(el.Attributes(), "DefaultValue");
                    if (!string.IsNullOrEmpty(defaultValue))
                    {
                        value = defaultValue;
                    }
                }

                return value;
            

        }


        /// <summary>
        /// Closes only the entries still marked open (true), with one WriteEndElement per entry.
        /// </summary>
        private void WriteEndElementsForBeforeGrouping()
        {
            foreach (var kvp in _beforeFirstGroupMappingElements.Where(x=>x.Value))
            {
                _writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Only the exact, case-sensitive value "True" counts; "true" does not.
        /// </summary>
        private bool IsRequiredElement(XElement el)
        {
            var attr = el.Attributes().FirstOrDefault(x => x.Name == "TFREQUIRED");
            if (attr == null)
            {
                return false;
            }
            else
            {
                return attr.Value == "True";
            }
        }

        /// <summary>
        /// Writes a container lazily. Its start tag appears only when it has mapped attributes, a
        /// child with a value, a required child, or a nested child with mapped leaf text somewhere
        /// below. Leaf children go through WriteChildElement; nested ones recurse.
        /// </summary>
        private void WriteElementWithChildren(XElement el, IInputCacheDataProvider provider)
        {
            var startElementWritten = WriteElementAttributes(el, provider);

            foreach (var child in el.Elements())
            {
                string value = string.Empty;
                try
                {
                    value = GetElementValue(child, provider);

                }
                catch (KeyNotFoundException ex)
                {

                    // Rethrows with the child's element name added, keeping the
                    // KeyNotFoundException type.
                    throw new KeyNotFoundException(string.Format(CultureInfo.InvariantCulture,"{0}. Element name: '{1}'. This might happen if the metadata hasn't been refreshed after changing the name of a column upstream.", ex.Message, child.Name));
                }

                // A required child is written even when empty, with null turned into an empty
                // string.
                if (!string.IsNullOrEmpty(value) || IsRequiredElement(child))
                {
                    if (value == null)
                    {
                        value = string.Empty;
                    }

                    if (!startElementWritten)
                    {
                        startElementWritten = WriteChildElementStart(el);
                    }

                    WriteChildElement(child, value);
                }

                if (child.HasElements || HasGroupMapping(child))
                {
                    // The container is opened first so the nested output lands inside it, but only
                    // when some descendant leaf has mapped text.
                    if (!startElementWritten && DoesElementHaveChildrenWithMappings(el))
                    {
                        startElementWritten = WriteChildElementStart(el);
                    }

                    if (HasGroupMapping(child))
                    {
                        WriteGroup(child, provider);
                    }
                    else
                    {
                        WriteElementWithChildren(child, provider);
                    }
                }


            }
            // After the first group, an opened container that is not tracked is closed here on
            // each pass. Tracked containers from before the group are left to the next check.
            if (startElementWritten && _hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
            {
                _writer.WriteEndElement();
                return;
            }


            // A container opened before the first group stays open while any child is a group,
            // leaving FinishWriter to close it; otherwise it is closed here and its tracked
            // entry is cleared so FinishWriter does not close it again.
            if (startElementWritten && !DoesElementAnyChildElementsHaveGroupMapping(el) && _beforeFirstGroupMappingElements.ContainsKey(el))
            {
                _writer.WriteEndElement();
                foreach (var kvp in _beforeFirstGroupMappingElements.Where(x => x.Key == el).ToList())
                {
                    _beforeFirstGroupMappingElements[kvp.Key] = false;
                }

            }
           
        }

        /// <summary>
        /// Writes a leaf's name and text only; the leaf's own attributes are not output. Before the
        /// first group, the leaf is recorded as closed (false), so later passes skip it. After
        /// that, it is written on every pass unless it was recorded earlier.
        /// </summary>
        private void WriteChildElement(XElement childEl, string value)
        {
            if (!_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(childEl))
            {
                _beforeFirstGroupMappingElements.Add(childEl, false);
                if (string.IsNullOrEmpty(childEl.Name.Namespace.NamespaceName))
                {
                    _writer.WriteStartElement(childEl.Name.LocalName);
                }
                else
                {
                    _writer.WriteStartElement(childEl.Name.LocalName, childEl.Name.Namespace.NamespaceName);
                }


                _writer.WriteString(value);

                _writer.WriteEndElement();
            }
            else if (_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(childEl))
            {
                if (string.IsNullOrEmpty(childEl.Name.Namespace.NamespaceName))
                {
                    _writer.WriteStartElement(childEl.Name.LocalName);
                }
                else
                {
                    _writer.WriteStartElement(childEl.Name.LocalName, childEl.Name.Namespace.NamespaceName);
                }


                _writer.WriteString(value);

                _writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Opens a container's start tag and returns true, recording it as open (true) when no
        /// group has been reached yet. Returns false when the element is already recorded, meaning
        /// it was opened or written earlier and must not be opened again.
        /// </summary>
        private bool WriteChildElementStart(XElement el)
        {
            if ( !_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
            {
                _beforeFirstGroupMappingElements.Add(el, true);

                if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                {
                    _writer.WriteStartElement(el.Name.LocalName);
                }
                else
                {
                    _writer.WriteStartElement(el.Name.LocalName, el.Name.Namespace.NamespaceName);
                }
                return true;
            }
            else if (_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
            {
                if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                {
                    _writer.WriteStartElement(el.Name.LocalName);
                }
                else
                {
                    _writer.WriteStartElement(el.Name.LocalName, el.Name.Namespace.NamespaceName);
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// Searches depth-first for any descendant leaf whose text resolves to a mapping and stops
        /// at the first hit. Resolving lineage ids here can throw the same KeyNotFoundException or
        /// FormatException as writing does.
        /// </summary>
        private bool DoesElementHaveChildrenWithMappings(XElement el)
        {
            foreach (var element in el.Elements())
            {
                if (!String.IsNullOrEmpty(GetCurrentMapping(element)))
                {
                    return true;
                }

                if (element.HasElements)
                {
                    if (DoesElementHaveChildrenWithMappings(element))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Writes a leaf with its mapped attributes and text. Unlike WriteChildElement, it keeps no
        /// tracking, so inside a group it repeats for every row.
        /// </summary>
        private void WriteElement(XElement el, IInputCacheDataProvider provider)
        {
            bool startElementWritten = WriteElementAttributes(el, provider);


            string value = string.Empty;
            try
            {
                value = GetElementValue(el, provider);
            }
            catch (KeyNotFoundException ex)
            {

                throw new KeyNotFoundException(string.Format(CultureInfo.InvariantCulture,"{0}. Mapped element name: '{1}'. This might happen if the metadata hasn't been refreshed after changing the name of a column upstream.", ex.Message, el.Name));
            }
            

            // True when the value is non-empty or the element is required. An empty optional value
            // still leaves an element opened by its attributes; it is closed below with no text.
            if (!(string.IsNullOrEmpty(value) && !IsRequiredElement(el)))
            {
                if (value == null)
                {
                    value = string.Empty;
                }

                if (!startElementWritten)
                {

                    if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                    {
                        _writer.WriteStartElement(el.Name.LocalName);
                    }
                    else
                    {
                        _writer.WriteStartElement(el.Name.LocalName, el.Name.Namespace.NamespaceName);
                    }
                    startElementWritten = true;
                }
              
                _writer.WriteString(value);
                
            }

            if (startElementWritten)
            {
                _writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Leaf text starting with "@@" is returned as is. Other non-empty text must be a lineage
        /// id and is turned into a column name. Elements with children, or with empty text, give an
        /// empty mapping.
        /// </summary>
        private  string GetCurrentMapping(XElement element)
        {
            string value = String.Empty;

            if (!(String.IsNullOrEmpty(element.Value) || element.HasElements))
            {

                value = element.Value.StartsWith("@@", StringComparison.OrdinalIgnoreCase) ? element.Value : GetColumnNameFromLineageId(element.Value);
              

            }

            return value;

        }

        /// <summary>
        /// Opens the start tag on the first attribute that yields a mapping and writes each mapped
        /// attribute. It returns whether the tag was opened.
        /// </summary>
        private bool WriteElementAttributes(XElement el, IInputCacheDataProvider provider)
        {
            var hasElementAttributes = false;
            foreach (var child in el.Attributes())
            {
                MappingData mapping = GetSourceMapping(child);

                var shouldNotWriteAttributeValue = child.Value == "TFREQUIRED";

                if (mapping == null || shouldNotWriteAttributeValue)
                {
                    continue;
                }

                if (!hasElementAttributes)
                {

                    if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                    {
                        _writer.WriteStartElement(el.Name.LocalName);
                    }
                    else
                    {
                        _writer.WriteStartElement(el.Name.LocalName, el.Name.Namespace.NamespaceName);
                    }

                    hasElementAttributes = true;
                }
                
                WriteAttributeValue(provider, mapping, child);
            }

            return hasElementAttributes;
        }

        /// <summary>
        /// Column mappings read provider.GetData; variable mappings read GetVariableValue.
        /// DefaultValue replaces only a null result, and an empty result omits the attribute. A
        /// missing variable gives an empty string, so the attribute is omitted rather than
        /// defaulted. Attributes are written by local name only.
        /// </summary>
        private void WriteAttributeValue(IInputCacheDataProvider provider, MappingData mapping, XAttribute attr)
        {
            var attributeValue = mapping.MappingType == MappingData.MappingTypeEnum.Data ? provider.GetData(mapping.Mapping) : GetVariableValue(mapping.Mapping);

            if (!string.IsNullOrEmpty(mapping.DefaultValue) && attributeValue == null)
            {
                _writer.WriteStartAttribute(attr.Name.LocalName);
                _writer.WriteString(mapping.DefaultValue);
                _writer.WriteEndAttribute();
                return;
            }

            if (!string.IsNullOrEmpty(attributeValue))
            {
                _writer.WriteStartAttribute(attr.Name.LocalName);
                _writer.WriteString(attributeValue);
                _writer.WriteEndAttribute();
            }
        }


        /// <summary>
        /// Must be called last. It closes containers still recorded open from before the first
        /// group, then closes the root opened by StartWriter, then flushes.
        /// </summary>
        public void FinishWriter()
        {
            WriteEndElementsForBeforeGrouping();

            _writer.WriteEndElement();

            _writer.Flush();
         
        }
    }
}
