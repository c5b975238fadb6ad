/*
 * Renders an XML template into an XmlWriter, filling it with values from a CacheDataProvider and
 * from SSIS variables. WriteXml first rewrites the parsed template in place, turning
 * TFMappingGroup and TFMappingAttribute child elements into attributes on their parent, and then
 * walks the template from the root. An element carrying a TFMappingGroup attribute is repeated
 * once for each row that the cache provider's MoveNext reports for that group, and nested groups
 * are handled recursively inside each row. Text or attribute values of the form #digits name a
 * column by lineage ID, and @@name names a variable. Non-namespace attributes without a mapping
 * are not written. The writer, the variable cache and the first-group flag are shared across the
 * recursive calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Xml.Linq;
using System.Text.RegularExpressions;
namespace GarbeNix.TaskFactory.Components.Transforms.Xml
{
    /// <summary>
    /// Keeps the parsed template and the state of one rendering. Every write method uses the writer
    /// stored by WriteXml, so WriteXml is the entry point that sets this state up.
    /// </summary>
    class XmlGenerator
    {

        /// <summary>
        /// Used here in two ways: GetData resolves a column name to its current value, and MoveNext
        /// advances the rows of a named group.
        /// </summary>
        private readonly CacheDataProvider _cacheProvider;
        /// <summary>
        /// Assigned by WriteXml and null until then, so the private write methods rely on WriteXml
        /// having run first.
        /// </summary>
        private XmlWriter _writer;
        /// <summary>
        /// Parsed once in the constructor and rewritten in place by ConvertMappingsXml, so the
        /// TFMapping child elements are gone after the first WriteXml.
        /// </summary>
        private readonly XDocument _doc;
        /// <summary>
        /// Maps lineage IDs to column names. When it is null, lineage strings are passed on
        /// unchanged as column names.
        /// </summary>
        private readonly Dictionary<int, string> _columnLineageIds;
        /// <summary>
        /// Each variable value is read once and then reused by name for the life of this instance,
        /// so a change to a variable after its first read is not seen here.
        /// </summary>
        private readonly Dictionary<string, string> _variables = new Dictionary<string, string>();
        /// <summary>
        /// TFMappingGroup is matched as an exact attribute name. The TFMapping filter in
        /// ProcessElementAttributes matches any attribute name that contains that text.
        /// </summary>
        private const string Tfmappinggroup = "TFMappingGroup";
        private const string Tfmapping = "TFMapping";
        private const string Tfmappingattribute = "TFMappingAttribute";
        /// <summary>
        /// GetVariableValue uses this to lock and read one variable at a time.
        /// </summary>
        private readonly IDTSVariableDispenser100 _variableDispenser;
        /// <summary>
        /// WriteGroup sets this on entry, whether or not its group has rows, and nothing clears it.
        /// WriteElementWithChildren uses it to choose which branch writes a start tag.
        /// </summary>
        private bool _hasHitFirstGroupMapping;
        /// <summary>
        /// Holds elements whose tags were written while _hasHitFirstGroupMapping was false, keyed
        /// by reference. True marks a container and false marks a leaf child. A recorded element is
        /// not written again, and WriteElementWithChildren does not write the end tag of a recorded
        /// container.
        /// </summary>
        Dictionary<XElement, bool> _beforeFirstGroupMappingElements = new Dictionary<XElement, bool>();

        /// <summary>
        /// The template must be well-formed XML. XDocument.Parse throws otherwise, so a bad
        /// template fails at construction rather than at write time.
        /// </summary>
        public XmlGenerator(
            CacheDataProvider provider, 
            Dictionary<int,string> columnLineageIds, 
            string xmlContents, 
            IDTSVariableDispenser100 variables)
        {
            _cacheProvider = provider;
            _columnLineageIds = columnLineageIds;
            _variableDispenser = variables;
            _doc = XDocument.Parse(xmlContents);
            
        }

        /// <summary>
        /// Returns the variable's value as a string. It uses the cache when the name is present;
        /// otherwise it locks the variable for read, reads the first entry of the dispensed
        /// collection, unlocks and caches the value. Example: a variable "User::Count" holding 5 is
        /// read once and cached as "5", and later calls return "5" without going to the dispenser.
        /// </summary>
        private string GetVariableValue(string variableName)
        {
            if(_variables.ContainsKey(variableName))
            {
                return _variables[variableName];
            }

            //not in dictionary. call it
            IDTSVariables100 vars = null;
            // The lock and fetch must come before vars[0] is read, and the Unlock call below
            // releases the lock taken here.
            _variableDispenser.LockForRead(variableName);
            _variableDispenser.GetVariables(out vars);

            // ToString throws if the variable's Value is null.
            string value = vars[0].Value.ToString();

            vars.Unlock();

            //cache all so we dont get this variable again.
            _variables.Add(variableName, value);

            return value;
        }

        /// <summary>
        /// Turns "#12" into 12 and returns the column name stored for that ID. When a dictionary is
        /// present, the string must reduce to an integer once '#' is removed: other text makes
        /// Convert.ToInt32 throw FormatException, and an unknown ID makes the lookup throw
        /// KeyNotFoundException. Null or empty input is returned unchanged.
        /// </summary>
        private string GetColumnNameFromLineageId(string lineageId)
        {
            if(_columnLineageIds == null)
            {
                return lineageId; //use lineageId
            }

            if(!string.IsNullOrEmpty(lineageId))
            {
                int lineageID = Convert.ToInt32(lineageId.Replace("#", string.Empty));
                return _columnLineageIds[lineageID];
            }

            return lineageId;
        }

        /// <summary>
        /// Stores the writer, rewrites the template's mapping elements into attributes, writes the
        /// root subtree and flushes. The conversion must come before ProcessRoot, which reads
        /// mappings only from attributes.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            if(writer == null)
            {
                throw new ArgumentNullException("writer");
            }
            _writer = writer;

            // Mutates _doc. On a second call no TFMapping elements remain, so this step does
            // nothing.
            ConvertMappingsXml(_doc);

            ProcessRoot(_doc.Root);

            _writer.Flush();

        }

        /// <summary>
        /// Returns the same document it was given, after its mapping elements have been turned into
        /// attributes.
        /// </summary>
        XDocument ConvertMappingsXml(XDocument doc)
        {
            ConvertMappingsForElement(doc.Root);

            return doc;
        }

        /// <summary>
        /// Moves the first TFMappingGroup child's text into a TFMappingGroup attribute. Each
        /// TFMappingAttribute child becomes an attribute named by its MappingName, whose value is
        /// the child's text, UseValue, DefaultValue and FixedValue joined by '|'. Example:
        /// &lt;Row&gt;&lt;TFMappingAttribute MappingName="id"
        /// DefaultValue="0"&gt;#12&lt;/TFMappingAttribute&gt;&lt;/Row&gt; becomes &lt;Row
        /// id="#12||0|"&gt;.
        /// </summary>
        void ConvertMappingsForElement(XElement element)
        {
            // Only the first group marker is converted; any further TFMappingGroup children stay
            // as ordinary elements.
            var mapping = element.Elements().Where(a => a.Name.LocalName.ToString() == Tfmappinggroup)
                                            .FirstOrDefault();
            if(mapping != null)
            {
                element.SetAttributeValue(Tfmappinggroup, mapping.Value);
                mapping.Remove();
            }

            // ToList is needed because the loop removes the elements it iterates over.
            var mappingAtts = element.Elements().Where(a => a.Name.LocalName.ToString() == Tfmappingattribute)
                            .ToList();

            foreach(var attr in mappingAtts)
            {
                // A missing UseValue, DefaultValue or FixedValue gives an empty part, so the
                // packed value has exactly three pipes unless the text itself contains one.
                string resultSet = attr.Value + "|";
                resultSet = resultSet + GetValueFromAttribute(attr.Attributes(),"UseValue") + "|";
                resultSet = resultSet + GetValueFromAttribute(attr.Attributes(), "DefaultValue") + "|";
                resultSet += GetValueFromAttribute(attr.Attributes(), "FixedValue");

                // Throws if MappingName is absent, because Attribute returns null. When two
                // children share a MappingName, the later one overwrites the earlier.
                element.SetAttributeValue(attr.Attribute("MappingName").Value, resultSet);

                attr.Remove();

            }


            // Recursion runs after the removals and only into children that still have child
            // elements, since a leaf cannot hold marker elements.
            foreach(var el in element.Elements())
            {
                if(el.HasElements)
                {
                    ConvertMappingsForElement(el);
                }
            }
        }

        /// <summary>
        /// Matches an unqualified attribute name. Returns an empty string when the attribute is
        /// absent, so callers can concatenate the result or test it with IsNullOrEmpty.
        /// </summary>
        string GetValueFromAttribute(IEnumerable<XAttribute> attributes,string attributeName)
        {
            var att = attributes.FirstOrDefault(x => x.Name == attributeName);

            if(att != null)
            {
                return att.Value;
            }

            return string.Empty;
        }

        /// <summary>
        /// Writes the root with its namespace, then its attributes, then each child. Children that
        /// contain elements go through WriteGroup, and leaves go through WriteElement.
        /// </summary>
        void ProcessRoot(XElement root)
        {
            if(root == null)
            {
                return;
            }

            var rootEl = root;

            _writer.WriteStartElement(rootEl.Name.LocalName, rootEl.Name.NamespaceName);

            ProcessElementAttributes(root);

            var rowSets = root.Elements();
            foreach(var element in rowSets)
            {
                // A container child without a TFMappingGroup attribute gets no mapping in
                // WriteGroup, so neither it nor its subtree is written.
                if(element.HasElements)
                {
                    WriteGroup(element);
                 }
                else
                {
                    WriteElement(element);
                }
            }



            _writer.WriteEndElement();
           
        }

        /// <summary>
        /// Writes the element's attributes, skipping any whose name contains "TFMapping". Namespace
        /// declarations are copied. Other attributes are written only when GetSourceMapping finds a
        /// column or variable mapping, so literal attribute values are left out.
        /// </summary>
        void ProcessElementAttributes(XElement element)
        {
            var attrs = element.Attributes().Where(a => !a.Name.ToString().Contains(Tfmapping)).ToList();
            foreach(XAttribute attr in attrs)
            {

                // Both prefixed declarations, which sit in the xmlns namespace, and the plain
                // default "xmlns" attribute have names containing "xmlns", so they bypass mapping.
                if (!attr.Name.ToString().Contains("xmlns"))
                {
                    var mapping = GetSourceMapping(attr);
                    if (mapping != null)
                    {
                        // A column mapping reads the current row from the cache; a variable
                        // mapping goes through the variable cache.
                        var attValue = mapping.MappingType == MappingData.MappingTypeEnum.Data ? 
                                            _cacheProvider.GetData(mapping.Mapping) : 
                                            GetVariableValue(mapping.Mapping);

                        // The default applies only when the lookup returned null; an empty string
                        // is written as an empty attribute. DefaultValue is set only by the pipe
                        // form.
                        if(!string.IsNullOrEmpty(mapping.DefaultValue) && attValue == null)
                        {
                            _writer.WriteStartAttribute(attr.Name.LocalName);
                            _writer.WriteString(mapping.DefaultValue);
                            _writer.WriteEndAttribute();
                        }

                        else if (attValue != null)
                        {
                            _writer.WriteStartAttribute(attr.Name.LocalName);
                            _writer.WriteString(attValue);
                            _writer.WriteEndAttribute();
                        }
                    }
                }
                else if (attr.Name.Namespace == XNamespace.Xmlns)
                {
                    // Re-emits a prefixed declaration with its prefix, so the output keeps the
                    // same prefix bindings.
                    _writer.WriteAttributeString("xmlns", attr.Name.LocalName, XNamespace.Xmlns.NamespaceName, attr.Value);
                }
                else
                {
                    // Reached for the unprefixed xmlns attribute, whose own namespace is empty; it
                    // is written as a plain attribute named xmlns.
                    _writer.WriteStartAttribute(attr.Name.LocalName);
                    _writer.WriteString(attr.Value);
                    _writer.WriteEndAttribute();
                }

            }
        }

        MappingData GetSourceMapping(XAttribute source)
        {
            Regex columnLineageMapping = new Regex(@"#[0-9]+");
            Regex variableMapping = new Regex(@"@@([a-zA-Z0-9_:]+)");

            if (source != null)
            {
                if (!string.IsNullOrEmpty(source.Value) && columnLineageMapping.IsMatch(source.Value))
                {
                    //we should the column name for the lineageId
                    //so go get it.
                    if(source.Value.Contains('|'))
                    {
                        //user has mapped default value
                        var RowMapping = source.Value.Split('|');
                        // The pipe form built by ConvertMappingsForElement is
                        // text|UseValue|DefaultValue|FixedValue, and fewer than four parts makes
                        // the indexing throw. Example: "#12||0|" gives the column for lineage 12
                        // with default "0".
                        return new MappingData()
                        {
                            Mapping = GetColumnNameFromLineageId(RowMapping[0]),
                            MappingType = MappingData.MappingTypeEnum.Data,
                            DefaultValue = RowMapping[2],
                            FixedValue = RowMapping[3],
                            UseValue = RowMapping[1]
                        };
                    }
                    else
                    {
                        // The whole value is treated as the lineage string, so with a lineage map
                        // present it must be only '#' and digits.
                        return new MappingData()
                        {
                            Mapping = GetColumnNameFromLineageId(source.Value),
                            MappingType = MappingData.MappingTypeEnum.Data
                        };
                    }
                    
                }
                else if (!string.IsNullOrEmpty(source.Value))  //think variables
                {
                    var matches = variableMapping.Matches(source.Value);

                    if(matches.Count > 0) //we are good to go!
                    {
                        if (source.Value.Contains('|'))
                        {
                            //user has mapped default value
                            var RowMapping = source.Value.Split('|');
                            // The variable name comes from the first @@ match anywhere in the
                            // value, not necessarily from its first part. Example:
                            // "@@User::Name|||" gives "User::Name".
                            return new MappingData()
                            {
                                Mapping = matches[0].Groups[1].Value,
                                MappingType = MappingData.MappingTypeEnum.Variable,
                                DefaultValue = RowMapping[2],
                                FixedValue = RowMapping[3],
                                UseValue = RowMapping[1]
                            };
                        }
                        else
                        {
                            return new MappingData()
                            {
                                Mapping = matches[0].Groups[1].Value,
                                MappingType = MappingData.MappingTypeEnum.Variable
                            };
                        }   
                    }
                }
               
            }


            return null;
        }

        /// <summary>
        /// True only for an attribute named exactly TFMappingGroup with no namespace, as produced
        /// by ConvertMappingsForElement or written directly in the template.
        /// </summary>
        bool HasGroupMapping(XElement source)
        {
            if(source != null)
            {
                return source.Attributes().FirstOrDefault(a => a.Name.ToString() == Tfmappinggroup) != null;
            }

            return false;
        }

        /// <summary>
        /// Builds a Data mapping whose Mapping is the raw TFMappingGroup attribute text. That text
        /// is passed to MoveNext as a group name without any lineage lookup. Returns null when the
        /// attribute is missing or empty.
        /// </summary>
        MappingData GetSourceMapping(XElement source)
        {
            if(source != null)  
            {
                string mappingValue = source.Attributes().Where(a => a.Name.ToString() == Tfmappinggroup)
                                                .Select(a => a.Value).FirstOrDefault();
                if(!string.IsNullOrEmpty(mappingValue))
                {
                    return new MappingData()
                    {
                        Mapping = mappingValue,
                        MappingType = MappingData.MappingTypeEnum.Data
                    };
                }
            }

            return null;

        }

        /// <summary>
        /// Repeats the group element once for each row the cache provider reports for the group's
        /// mapping. Each pass writes the start tag by local name, then its attributes, then each
        /// child as a nested group, a container or a leaf, and then calls MoveNext again. A missing
        /// mapping or a false first MoveNext writes nothing for the group.
        /// </summary>
        void WriteGroup(XElement group)
        {
            var mapping = GetSourceMapping(group);
            bool keepGoing = false;

            if (mapping != null)
            {
                keepGoing = _cacheProvider.MoveNext(mapping.Mapping);
            }

            // Set before any row is written, and also for empty groups, so everything written
            // afterwards takes the post-group branches in WriteElementWithChildren.
            _hasHitFirstGroupMapping = true;
            if (keepGoing)
            {
                while (keepGoing)
                {
                    _writer.WriteStartElement(group.Name.LocalName);
                    // Attribute values read here come from the row that MoveNext has just made
                    // current.
                    ProcessElementAttributes(group);

                    var rowNodes = group.Elements();

                    foreach (var el in rowNodes)
                    {
                        if (HasGroupMapping(el))
                        {
                            // The nested group advances its own mapping inside each row of the
                            // outer group.
                            WriteGroup(el);
                        }
                        else if(el.HasElements)
                        {
                            WriteElementWithChildren(el);
                        }
                        else
                        {
                            WriteElement(el);
                        }
                    }
                    _writer.WriteEndElement();

                    // mapping is non-null here, because keepGoing can only be true after a mapping
                    // was found.
                    keepGoing = _cacheProvider.MoveNext(mapping.Mapping);
                }
            }

            // Runs after every group, nested ones included, so output is flushed as groups finish.
            _writer.Flush();
        }

        /// <summary>
        /// Writes a container only when it has content, opening its start tag lazily. The tag opens
        /// on a mapped attribute, on the first child with a non-empty value, or before a nested
        /// child when some child of el carries a mapping. Leaf children with empty values are
        /// skipped and nested children recurse. The end tag is written only when the tag counts as
        /// opened and el is not in _beforeFirstGroupMappingElements.
        /// </summary>
        void WriteElementWithChildren(XElement el)
        {
            bool wroteStart = WriteElementAttributes(el);

            foreach (var child in el.Elements())
            {
                // Empty for a child that has child elements, since GetCurrentMapping maps only
                // leaves.
                var childValue = GetElementValue(child);

                if (!string.IsNullOrEmpty(childValue))
                {
                    if (!wroteStart)
                    {
                        // Before the first group, el is recorded so that its start tag is written
                        // only once.
                        if (!_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
                        {
                            _beforeFirstGroupMappingElements.Add(el, true); 
                            if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                            {
                                _writer.WriteStartElement(el.Name.LocalName);
                            }
                            else
                            {
                                _writer.WriteStartElement(el.Name.LocalName,el.Name.Namespace.NamespaceName);
                            }
                            wroteStart = true;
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
                        }

                        // Marked as opened even when el was already recorded and this call wrote
                        // no tag.
                        wroteStart = true;
                    }
                    // Writes the leaf child as a complete element with its value; a recorded child
                    // is never written again.
                    if (!_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(child))
                    {
                        _beforeFirstGroupMappingElements.Add(child, false);

                        if (string.IsNullOrEmpty(child.Name.Namespace.NamespaceName))
                        {
                            _writer.WriteStartElement(child.Name.LocalName);
                        }
                        else
                        {
                            _writer.WriteStartElement(child.Name.LocalName, child.Name.Namespace.NamespaceName);
                        }
                        _writer.WriteString(childValue);
                        _writer.WriteEndElement();
                    }
                    else if (_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(child)) 
                    {
                        if (string.IsNullOrEmpty(child.Name.Namespace.NamespaceName))
                        {
                            _writer.WriteStartElement(child.Name.LocalName);
                        }
                        else
                        {
                            _writer.WriteStartElement(child.Name.LocalName, child.Name.Namespace.NamespaceName);
                        }

                        _writer.WriteString(childValue);
                        _writer.WriteEndElement();
                    }
                   

                    
                }

                // Nested children are handled whether or not the leaf step above wrote anything.
                if (child.HasElements || HasGroupMapping(child))
                {
                    // DoesElementHaveChildrenWithMappings checks all of el's children for mapping
                    // expressions, not resolved values, so the tag may open around a subtree that
                    // writes nothing. When it returns false, the child is still processed without
                    // el's start tag.
                    if (!wroteStart && DoesElementHaveChildrenWithMappings(el))
                    {
                        if (!_hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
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

                            wroteStart = true;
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

                            wroteStart = true;
                        }
 
                    }
                    // Group children repeat per row; other containers recurse into this method.
                    if (HasGroupMapping(child))
                    {
                        WriteGroup(child);
                    }
                    else
                    {
                        WriteElementWithChildren(child);
                    }
                }

            }

            // Elements recorded in _beforeFirstGroupMappingElements are not closed here.
            if(wroteStart && _hasHitFirstGroupMapping && !_beforeFirstGroupMappingElements.ContainsKey(el))
            { 
                _writer.WriteEndElement();
            }
        }

        /// <summary>
        /// True when any direct child carries a TFMappingGroup attribute.
        /// </summary>
        bool DoesElementAnyChildElementsHaveGroupMapping(XElement source)
        {
            return source.Elements().Any(HasGroupMapping);
        }

        string GetElementValue(XElement el)
        {
            string elementMapping = GetCurrentMapping(el);
            if(string.IsNullOrEmpty(elementMapping))
            {
                return String.Empty;
            }

            string resultValue = elementMapping.StartsWith("@@") ? GetVariableValue(elementMapping.Replace("@@", string.Empty)) :
                                                                   _cacheProvider.GetData(elementMapping);
                         

            //hit the default value hone 
            if (string.IsNullOrEmpty(resultValue))
            {
                string defValue = GetValueFromAttribute(el.Attributes(),"DefaultValue");

                if(!string.IsNullOrEmpty(defValue))
                {
                    resultValue = defValue;
                }
            }

            return resultValue; 

            
        }

        /// <summary>
        /// Returns the mapping expression held in a leaf's text. "@@" expressions are returned as
        /// they are; anything else is converted from a lineage ID to a column name. Containers and
        /// empty leaves give an empty string.
        /// </summary>
        string GetCurrentMapping(XElement element)
        {
            string result = string.Empty;
            
            if(!string.IsNullOrEmpty(element.Value) && !element.HasElements)
            {
                //we got one?!
                result = !element.Value.StartsWith("@@") ? GetColumnNameFromLineageId(element.Value) 
                                                         : element.Value;
            }


            return result;
        }


        /// <summary>
        /// Searches depth-first for any descendant leaf with a mapping expression and stops at the
        /// first hit. Only expressions are checked, so a mapped column whose value is empty still
        /// counts.
        /// </summary>
        bool DoesElementHaveChildrenWithMappings(XElement el)
        {

            foreach (var child in el.Elements())
            {
                var childValue = GetCurrentMapping(child);

                if (!string.IsNullOrEmpty(childValue))
                {
                    return true;
                }

                if ((child.HasElements && DoesElementHaveChildrenWithMappings(child)))
                {
                    return true;
                }

            }

            return false;
        }


       /// <summary>
       /// Opens the element's start tag at the first mapped attribute and writes each mapped
       /// attribute through WriteAttributeValue. Returns whether the tag was opened, so the caller
       /// does not open it again. Unmapped attributes are not written.
       /// </summary>
       bool WriteElementAttributes(XElement el)
        {
            bool write = false;
            //TFMappingAttribute
            var attributes = el.Attributes();

            foreach (var attribute in attributes)
            {
                var mapping = this.GetSourceMapping(attribute);

                if (mapping != null)
                {
                    if (!write)
                    {
                        if (string.IsNullOrEmpty(el.Name.Namespace.NamespaceName))
                        {
                            _writer.WriteStartElement(el.Name.LocalName);
                        }
                        else
                        {
                            _writer.WriteStartElement(el.Name.LocalName,el.Name.Namespace.NamespaceName);
                        }
                        write = true;

                    }
                    WriteAttributeValue(mapping, attribute);
                }
            }

            return write;
        }


        /// <summary>
        /// Resolves the attribute like ProcessElementAttributes, except that an empty value is left
        /// out. A null result uses DefaultValue when one is set, and a non-empty result is written.
        /// </summary>
        void WriteAttributeValue(MappingData mapping,XAttribute attr)
        {
            //have to write it anyway
            var attrValue = (mapping.MappingType == MappingData.MappingTypeEnum.Data ) ? 
                                _cacheProvider.GetData(mapping.Mapping) : 
                                GetVariableValue(mapping.Mapping);

            if (!string.IsNullOrEmpty(mapping.DefaultValue) && attrValue == null)
            {
                _writer.WriteStartAttribute(attr.Name.LocalName);
                _writer.WriteString(mapping.DefaultValue);
                _writer.WriteEndAttribute();
                return;
            } 
            else if (!string.IsNullOrEmpty(attrValue))
            {
                _writer.WriteStartAttribute(attr.Name.LocalName);
                _writer.WriteString(attrValue);
                _writer.WriteEndAttribute();
            }
            
        }
        /// <summary>
        /// Writes a leaf element. Its text becomes a mapping expression (lineage ID to column name,
        /// or a "@@" variable), and mapped attributes open the start tag by local name. The text
        /// value is written without a DefaultValue fallback. An element with a text mapping is
        /// written even when its value is empty; one with neither a text mapping nor mapped
        /// attributes is not written.
        /// </summary>
        void WriteElement(XElement el)
        {
            bool hasStarted = false;
            string elementMapping = string.Empty;

            //if it has value then it has data.
            if (!string.IsNullOrEmpty(el.Value))
            {
                //its a mapping to the data
                if (!el.Value.StartsWith("@@"))
                {
                    // Follows the same lineage rules as GetColumnNameFromLineageId: with a lineage
                    // map present, the text must be '#' and digits.
                    elementMapping = GetColumnNameFromLineageId(el.Value);
                }
                else //its variable
                {
                    //good to go.
                    elementMapping = el.Value;
                }

            }

            
            //TFMappingAttribute
            var attributes = el.Attributes();

            foreach (var attribute in attributes)
            {
                var mapping = this.GetSourceMapping(attribute);

                if (mapping != null)
                {
                    if (!hasStarted)
                    {
                        _writer.WriteStartElement(el.Name.LocalName);
                        hasStarted = true;
                    }
                    var attValue = mapping.MappingType == MappingData.MappingTypeEnum.Data ? _cacheProvider.GetData(mapping.Mapping) : GetVariableValue(mapping.Mapping);

                    // As in ProcessElementAttributes, an empty non-null value is still written as
                    // an empty attribute.
                    if (!string.IsNullOrEmpty(mapping.DefaultValue) && attValue == null)
                    {
                        _writer.WriteStartAttribute(attribute.Name.LocalName);
                        _writer.WriteString(mapping.DefaultValue);
                        _writer.WriteEndAttribute();
                    }
                    else if (attValue != null)
                    {
                        _writer.WriteStartAttribute(attribute.Name.LocalName);
                        _writer.WriteString(attValue);
                        _writer.WriteEndAttribute();
                    }
                }
            }

            if (!string.IsNullOrEmpty(elementMapping))
            {
                // The variable name is the expression with every "@@" removed.
                var textValue = elementMapping.StartsWith("@@") ? GetVariableValue(elementMapping.Replace(@"@@", "")) : _cacheProvider.GetData(elementMapping);

                if (!hasStarted)
                {
                    _writer.WriteStartElement(el.Name.LocalName);
                    hasStarted = true;
                }

                _writer.WriteString(textValue);

                _writer.WriteEndElement();

                // Returning here skips the closing block below, which handles only elements opened
                // by attributes alone.
                return;
            }

            //if its not empty or variable we dont want it.
            if (hasStarted)
            {
                _writer.WriteEndElement();
            }

        }   

    }

    /// <summary>
    /// The result of resolving a mapping: Mapping holds a column name for Data and a variable name
    /// for Variable. DefaultValue, UseValue and FixedValue are filled only from the four-part pipe
    /// form and otherwise stay null.
    /// </summary>
    class MappingData
    {
        public string Mapping { get; set; }
        public MappingTypeEnum MappingType { get; set; }
        public string DefaultValue { get; set; }
        public string UseValue { get; set; }
        public string FixedValue { get; set; }
        
        public enum MappingTypeEnum
        {
            Data,
            Variable
        }
    }

}
