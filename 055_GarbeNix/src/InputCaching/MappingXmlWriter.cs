/*
 * Renders an XML template into output XML, filling it with values from a row navigator and from
 * package variables. Write first rewrites the parsed template in place. It turns TFMappingGroup
 * and TFMappingAttribute child elements into attributes of their parents, then walks the template
 * from its root. An element carrying a group mapping is repeated once for each row the navigator
 * advances to. Leaf text and attribute values holding a '#n' column key or an '@@name' variable
 * reference are replaced by the resolved value, and attributes without such a reference are
 * dropped. All output goes through the XmlWriter that Write stores, so the writing methods only
 * work inside a Write call.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;

namespace InputCaching
{
    class MappingXmlWriter
    {
        #region Fields
        /// <summary>
        /// Source of row data: GetMappedValue resolves a key against the current row, and
        /// processGroupedNodes repeats an element for as long as AdvanceRow returns true.
        /// </summary>
        private readonly RelationNavigator targetMapper;
        /// <summary>
        /// Assigned by Write, so it stays null until Write runs.
        /// </summary>
        private System.Xml.XmlWriter writer;
        /// <summary>
        /// Parsed once in the constructor; Write changes it in place through
        /// MoveGroupingAttributes, so a later Write finds the helper elements already converted.
        /// </summary>
        private readonly XDocument targetDocument;
        /// <summary>
        /// Maps the number in a '#n' key to the key passed to the navigator; when null, keys are
        /// passed on unchanged.
        /// </summary>
        private readonly Dictionary<int, string> mappingFields;
        /// <summary>
        /// Local name of the helper element whose text becomes the parent's TFMappingGroup
        /// attribute, naming the grouping to iterate.
        /// </summary>
        private const string MappingGroup = "TFMappingGroup";
        /// <summary>
        /// Substring writeAttributes uses to keep every TFMapping* attribute out of the output.
        /// </summary>
        private const string Mapping = "TFMapping";
        /// <summary>
        /// Local name of helper elements turned into mapped attributes; each needs a MappingName
        /// attribute naming the attribute to create.
        /// </summary>
        private const string MappingAttribute = "TFMappingAttribute";
        /// <summary>
        /// Elements processChild has already opened or written on its non-keepWriting branches,
        /// checked so they are not emitted twice.
        /// </summary>
        private Dictionary<XElement, bool> writtenNodes = new Dictionary<XElement, bool>();
        private readonly IDTSVariableDispenser100 container;
        /// <summary>
        /// Variable values as strings, keyed by variable name, filled on first read by
        /// FetchVariableValue.
        /// </summary>
        private Dictionary<string, string> variableCache = new Dictionary<string, string>();
        /// <summary>
        /// Set to true by processGroupedNodes and not reset anywhere in this class.
        /// </summary>
        private bool keepWriting = false;
        #endregion

        #region Constructor
        /// <summary>
        /// documentContents must be well-formed XML, since XDocument.Parse throws otherwise;
        /// mappingFields may be null.
        /// </summary>
        public MappingXmlWriter(RelationNavigator mapper, Dictionary<int, string> mappingFields, 
            string documentContents, IDTSVariableDispenser100 variables)
        {

            targetMapper = mapper;
            this.mappingFields = mappingFields;
            container = variables;

            targetDocument = XDocument.Parse(documentContents);
        }
        #endregion

        #region Variable Methods
        /// <summary>
        /// Method to fetch variable value.
        /// </summary>        
        /// <param name="packageVariableName">Variable Name</param>
        /// <returns>Returns Variable Value as string.</returns>
        private string FetchVariableValue(string packageVariableName)
        {
            // Each variable is read from the dispenser once per instance; later calls return the
            // cached string even if the variable has changed since.
            if (variableCache.ContainsKey(packageVariableName))
                return variableCache[packageVariableName];

            IDTSVariables100 variableList = null;
            // Only one name is locked, so the returned collection's first entry is that variable;
            // it is unlocked after its value is taken.
            container.LockForRead(packageVariableName);
            container.GetVariables(out variableList);
            string variableValue = variableList[0].Value.ToString();
            variableList.Unlock();

            variableCache.Add(packageVariableName, variableValue);
            return variableValue;
        }

        /// <summary>
        /// Turns a '#n' key into a field name: every '#' is removed and the rest parsed as an
        /// integer, so '#12' looks up mappingFields[12]. Other characters make Convert.ToInt32
        /// throw FormatException, and a number missing from the dictionary throws
        /// KeyNotFoundException. With no dictionary, or for a null or empty key, the key comes back
        /// as it is.
        /// </summary>
        private string GetMappingValue(string key)
        {
            if (mappingFields == null)
                return key;

            if (!string.IsNullOrEmpty(key))
            {
                int checkMapping = Convert.ToInt32(key.Replace("#", string.Empty));
                return mappingFields[checkMapping];
            }

            return key;
        }
        #endregion

        /// <summary>
        /// Keeps the writer for all helper methods, normalises the template, writes it from the
        /// root and flushes without closing, so the caller still owns the writer.
        /// </summary>
        public void Write(System.Xml.XmlWriter writer)
        {
            if (writer == null) { throw new ArgumentNullException("writer"); }
            this.writer = writer;
            var targetDoc = RemoveEmptyNodes(targetDocument);

            writeTarget(targetDoc.Root);

            writer.Flush();
        }

        /// <summary>
        /// Returns the same document instance after MoveGroupingAttributes has modified it; only
        /// helper elements are removed.
        /// </summary>
        private XDocument RemoveEmptyNodes(XDocument doc)
        {
            MoveGroupingAttributes(doc.Root);

            return doc;
        }

        
        /// <summary>
        /// Recursively folds helper child elements into attributes of their parent. Only the first
        /// TFMappingGroup child is moved, matched by local name in any namespace, and its text
        /// becomes the parent's TFMappingGroup attribute.
        /// </summary>
        private void MoveGroupingAttributes(XElement el)
        {
            var groupingAttr = el.Elements().Where(a=>a.Name.LocalName.ToString() == MappingGroup).FirstOrDefault();
            if(groupingAttr != null)
            {
                el.SetAttributeValue(MappingGroup, groupingAttr.Value);
                groupingAttr.Remove();
            }

            // ToList takes a snapshot, so removing the helpers inside the loop does not disturb
            // the enumeration.
            var mappingAttr = el.Elements().Where(a => a.Name.LocalName.ToString() == MappingAttribute).ToList();
            foreach(var attr in mappingAttr)
            {
                // For <TFMappingAttribute MappingName="id"
                // DefaultValue="0">#1</TFMappingAttribute> the parent gets id="#1||0|"; there are
                // always four parts, which getMapping(XAttribute) relies on when it reads vals[1]
                // to vals[3].
                string value = attr.Value + "|";
                value += getAttrValue(attr.Attributes(), "UseValue") + "|";
                value += getAttrValue(attr.Attributes(), "DefaultValue") + "|";
                value += getAttrValue(attr.Attributes(), "FixedValue");

                // A TFMappingAttribute without a MappingName attribute throws
                // NullReferenceException here.
                el.SetAttributeValue(attr.Attribute("MappingName").Value, value);
                attr.Remove();
            }

            // Runs after the helpers are removed, so only children that still have children of
            // their own are visited; leaves need no change.
            foreach(var item in el.Elements())
            {
                if (item.HasElements)
                    MoveGroupingAttributes(item);
            }
        }

        /// <summary>
        /// Returns the value of the attribute with the given unqualified name, or an empty string
        /// when it is absent, so a missing part still fills its '|' slot.
        /// </summary>
        private string getAttrValue(IEnumerable<XAttribute> el, string attrName)
        {
            var attr = el.Where(a => a.Name == attrName).FirstOrDefault();
            if (attr != null)
                return attr.Value;

            return string.Empty;
        }

        /// <summary>
        /// Writes the root with its namespace and its mapped or namespace attributes. Children with
        /// elements go to processGroupedNodes, so a root child without a TFMappingGroup attribute,
        /// or whose grouping yields no row, is left out with its whole subtree; leaf children go to
        /// writeElement.
        /// </summary>
        private void writeTarget(XElement targetNode)
        {
            if (targetNode != null)
            {
                XElement refNode = targetNode;

                writer.WriteStartElement(refNode.Name.LocalName, refNode.Name.NamespaceName);
                writeAttributes(targetNode);
                foreach (var e in targetNode.Elements())
                {
                    if (e.HasElements)
                    {
                        processGroupedNodes(e);
                    }
                    else
                    {
                        writeElement(e);
                    }
                }

                writer.WriteEndElement();
            }
            
        }

        private void writeAttributes(XElement pObj)
        {
     
            // This filter is what keeps the TFMappingGroup attribute added by
            // MoveGroupingAttributes out of the output.
            foreach(var atr in pObj.Attributes().Where(a=>!a.Name.ToString().Contains(Mapping)).ToList())
            {
                // Namespace declarations are copied verbatim; any other attribute is written only
                // if getMapping finds a '#n' or '@@name' reference in it, so plain literal
                // attributes are dropped.
                if(!atr.Name.ToString().Contains("xmlns"))
                {
                    var mappingObj = getMapping(atr);                
                    if(mappingObj != null)
                    {
                        // Literal bindings resolve against the navigator's current row, variable
                        // bindings through the cached dispenser lookup.
                        string value = mappingObj.MappingType == ValueBinding.MappingKind.Literal? targetMapper.GetMappedValue(mappingObj.Mapping) : FetchVariableValue(mappingObj.Mapping);
                        // The default applies only when the resolved value is null; an empty
                        // string is still written as an empty attribute, unlike in
                        // writeWrapperNodeAttributes.
                        if(!string.IsNullOrEmpty(mappingObj.DefaultValue) && value == null)
                        {
                            writer.WriteStartAttribute(atr.Name.LocalName);
                            writer.WriteString(mappingObj.DefaultValue);
                            writer.WriteEndAttribute();
                        }
                        else if(value != null)
                        {
                            writer.WriteStartAttribute(atr.Name.LocalName);
                            writer.WriteString(value);
                            writer.WriteEndAttribute();
                        }
                    }
                }
                else
                {
                    // A prefixed declaration such as xmlns:p lies in the xmlns namespace and keeps
                    // that prefix; the default declaration has no namespace and is written under
                    // the local name 'xmlns'.
                    if (atr.Name.Namespace == XNamespace.Xmlns)
                        writer.WriteStartAttribute("xmlns", atr.Name.LocalName, XNamespace.Xmlns.NamespaceName);
                    else
                        writer.WriteStartAttribute(atr.Name.LocalName);
                    writer.WriteString(atr.Value);
                    writer.WriteEndAttribute();
                }
            }
        }

        #region Attribute Mapping
        private ValueBinding getMapping(XAttribute checkAttr)
        {
            Regex mapColumnPattern = new Regex("#[0-9]+");
            if (checkAttr != null)
            {
                if (!string.IsNullOrEmpty(checkAttr.Value))
                {
                    if (mapColumnPattern.IsMatch(checkAttr.Value))
                    {
                        if (checkAttr.Value.Contains('|'))
                        {
                            // With '|' present the value must split into at least four parts, or
                            // vals[3] throws; '#3|Y|N|' gives key GetMappingValue("#3"), UseValue
                            // 'Y', DefaultValue 'N' and an empty FixedValue.
                            var vals = checkAttr.Value.Split('|');
                            return new ValueBinding() { Mapping = GetMappingValue(vals[0]), MappingType = ValueBinding.MappingKind.Literal,
                                DefaultValue = vals[2], FixedValue = vals[3], UseValue = vals[1] };
                        }

                        return new ValueBinding() { Mapping = GetMappingValue(checkAttr.Value), MappingType = ValueBinding.MappingKind.Literal };
                    }
                }

                // Only reached when no '#n' key was found, so a value holding both forms is
                // treated as Literal.
                if (!string.IsNullOrEmpty(checkAttr.Value))
                {
                    Regex mapVariablePattern = new Regex("@@([a-zA-Z0-9_:]+)");
                    MatchCollection matches = mapVariablePattern.Matches(checkAttr.Value);
                    if (matches.Count > 0)
                    {
                        if (checkAttr.Value.Contains('|'))
                        {
                            // For '@@User::Name||none|' the variable is 'User::Name' and the
                            // default 'none'; only the first match counts.
                            var vals = checkAttr.Value.Split('|');
                            return new ValueBinding()
                            {
                                Mapping = matches[0].Groups[1].Value,
                                MappingType = ValueBinding.MappingKind.Variable,
                                DefaultValue = vals[2],
                                FixedValue = vals[3],
                                UseValue = vals[1]
                            };
                        }

                        return new ValueBinding() { Mapping = matches[0].Groups[1].Value, MappingType = ValueBinding.MappingKind.Variable };
                    }
                }

            }

            return null;
        }
        #endregion

        /// <summary>
        /// True when MoveGroupingAttributes gave the element a TFMappingGroup attribute, which
        /// marks it for row repetition.
        /// </summary>
        private bool hasMapping(XElement el)
        {
            if (el != null)
                return el.Attributes().FirstOrDefault(a => a.Name == MappingGroup) != null;

            return false;
        }

        /// <summary>
        /// Wraps the element's TFMappingGroup value as a Literal binding naming the grouping; null
        /// when it is absent or empty.
        /// </summary>
        private ValueBinding getMapping(XElement el)
        {
            if(el != null)
            {
                var groupMap = el.Attributes().Where(a => a.Name.ToString() == MappingGroup).Select(v => v.Value).FirstOrDefault();
                if (!string.IsNullOrEmpty(groupMap))
                {
                    return new ValueBinding() {Mapping = groupMap, MappingType = ValueBinding.MappingKind.Literal};
                }
            }

            return null;
        }

        /// <summary>
        /// Writes the element once per row of its grouping. Each pass writes the start tag and the
        /// mapped attributes, then the children: nested groups recurse, other elements with
        /// children go to processChild, and leaves go to writeElement. It then advances again. If
        /// AdvanceRow returns true three times and then false, three copies are written; with no
        /// grouping or no first row, nothing of the subtree is written.
        /// </summary>
        private void processGroupedNodes(XElement pObj)
        {
            var mapping = getMapping(pObj);
            bool hasMap = false;
            if(mapping != null)
            {
                hasMap = targetMapper.AdvanceRow(mapping.Mapping);
            }

            // Set before any child is written, so every processChild call below runs with
            // keepWriting true.
            keepWriting = true;

            if(hasMap)
            {
                while(hasMap)
                {
                    // Repeated elements are written by local name only; their namespace is not
                    // passed to the writer.
                    writer.WriteStartElement(pObj.Name.LocalName);
                    writeAttributes(pObj);
                    foreach(var e in pObj.Elements())
                    {
                        if(hasMapping(e))
                        {
                            processGroupedNodes(e);
                        }
                        else if(e.HasElements)
                        {
                            processChild(e);
                        }
                        else
                        {
                            writeElement(e);
                        }
                    }
                    writer.WriteEndElement();

                    // Advances the same grouping key; nested groups in the loop advance their own
                    // keys once for each outer row.
                    hasMap = targetMapper.AdvanceRow(mapping.Mapping);
                }
            }

            // Pushes each grouped element's output through to the underlying writer.
            writer.Flush();
        }

        /// <summary>
        /// Writes an element that has children but no grouping of its own. wroteWrapperNode opens
        /// it when an attribute is mapped. Otherwise it opens on demand, when the first leaf child
        /// resolves to a value or when a nested element with a descendant key is reached. Leaf
        /// children are written bare with their resolved text, and nested ones are recursed into.
        /// </summary>
        private void processChild(XElement pObj)
        {        
            bool hasGroupAttr = wroteWrapperNode(pObj);
            foreach (var item in pObj.Elements())
            {          
                // Empty for children with elements and for leaves whose value and DefaultValue are
                // both empty; such leaves are left out.
                var groupMapping = getGroupingElement(item);
                if (!string.IsNullOrEmpty(groupMapping))
                {
                    if (!hasGroupAttr)
                    {
                        if(!keepWriting && !writtenNodes.ContainsKey(pObj))
                        {
                            writtenNodes.Add(pObj, true);
                            if (string.IsNullOrEmpty(pObj.Name.Namespace.NamespaceName))
                            {
                                writer.WriteStartElement(pObj.Name.LocalName);
                            }
                            else
                            {
                                writer.WriteStartElement(pObj.Name.LocalName, pObj.Name.Namespace.NamespaceName);
                            }

                            hasGroupAttr = true;
                        }
                        else if(keepWriting && !writtenNodes.ContainsKey(pObj))
                        {
                            if (string.IsNullOrEmpty(pObj.Name.Namespace.NamespaceName))
                            {
                                writer.WriteStartElement(pObj.Name.LocalName);
                            }
                            else
                            {
                                writer.WriteStartElement(pObj.Name.LocalName, pObj.Name.Namespace.NamespaceName);
                            }
                        }

                        // From here on the element counts as open for this call, so later children
                        // do not open it again.
                        hasGroupAttr = true;
                    }

                    if(!keepWriting)
                    {
                        if(!writtenNodes.ContainsKey(item))
                        {
                            writtenNodes.Add(item, false);
                            if (string.IsNullOrEmpty(item.Name.Namespace.NamespaceName))
                            {
                                writer.WriteStartElement(item.Name.LocalName);
                            }
                            else
                            {
                                writer.WriteStartElement(item.Name.LocalName, item.Name.Namespace.NamespaceName);
                            }
                            writer.WriteString(groupMapping);
                            writer.WriteEndElement();       
                        } 
                    }

                    // The leaf is written with its resolved text only; its own attributes are not
                    // copied.
                    if (keepWriting)
                    {
                        if (!writtenNodes.ContainsKey(item))
                        {
                            if (string.IsNullOrEmpty(item.Name.Namespace.NamespaceName))
                            {
                                writer.WriteStartElement(item.Name.LocalName);
                            }
                            else
                            {
                                writer.WriteStartElement(item.Name.LocalName, item.Name.Namespace.NamespaceName);
                            }
                            writer.WriteString(groupMapping);
                            writer.WriteEndElement();
                        }
                    }
                }

                //Some group attributes or nodes only have the grouping element inside of in them.
                if (item.HasElements || hasMapping(item))
                {
                    // If nothing has opened the element yet, it is opened only when some
                    // descendant leaf has a key; otherwise the nested output goes straight into
                    // the enclosing element without this wrapper.
                    if (!hasGroupAttr)
                    {
                        if (EmptyNodeHasChildMapping(pObj))
                        {
                            if (!keepWriting)
                            {
                                if (!writtenNodes.ContainsKey(pObj))
                                {
                                    writtenNodes.Add(pObj, true);
                                    if (string.IsNullOrEmpty(pObj.Name.Namespace.NamespaceName))
                                    {
                                        writer.WriteStartElement(pObj.Name.LocalName);
                                    }
                                    else
                                    {
                                        writer.WriteStartElement(pObj.Name.LocalName, pObj.Name.Namespace.NamespaceName);
                                    }                                  
                                    hasGroupAttr = true;
                                } 
                            }
                            if(keepWriting)
                            {
                                if (!writtenNodes.ContainsKey(pObj))
                                {
                                    if (string.IsNullOrEmpty(pObj.Name.Namespace.NamespaceName))
                                    {
                                        writer.WriteStartElement(pObj.Name.LocalName);
                                    }
                                    else
                                    {
                                        writer.WriteStartElement(pObj.Name.LocalName, pObj.Name.Namespace.NamespaceName);
                                    }
                                    hasGroupAttr = true;
                                }
                            }

                            
                        }
                    }


                    // Nested elements with their own grouping are repeated per row; others recurse
                    // as plain containers.
                    if(hasMapping(item))
                    {
                        processGroupedNodes(item);
                    }
                    else
                    {
                        processChild(item);
                    }
                    
   
                }
                
            }

            // Closes the element when this call opened it while keepWriting was true, balancing
            // the start tag written above or in wroteWrapperNode.
            if((hasGroupAttr) && (keepWriting) && (!writtenNodes.ContainsKey(pObj)))
            {
                writer.WriteEndElement();
            }
        }

        private string getGroupingElement(XElement el)
        {
            string mapping = getElementValueCustom(el);
            if (string.IsNullOrEmpty(mapping))
                return string.Empty;

            var val = mapping.StartsWith("@@")
                ? FetchVariableValue(mapping.Replace("@@", string.Empty))
                : targetMapper.GetMappedValue(mapping);
            
            if(string.IsNullOrEmpty(val))
            {
                var defVal = getAttrValue(el.Attributes(), "DefaultValue");
                if(!string.IsNullOrEmpty(defVal))
                {
                    val = defVal;
                }
            }
            return val;
        }

        /// <summary>
        /// Returns a leaf's lookup key: variable references unchanged, other text through
        /// GetMappingValue, so with a field dictionary present any leaf text not of the '#n' form
        /// throws. Elements with children or no text yield an empty string.
        /// </summary>
        private string getElementValueCustom(XElement el)
        {
            string value = string.Empty;
            if (!string.IsNullOrEmpty(el.Value))
            {
                if (!el.HasElements)
                {
                    value = !el.Value.StartsWith("@@") ? GetMappingValue(el.Value) : el.Value;
                }
            }
            return value;
        }

        /// <summary>
        /// Depth-first search that stops at the first descendant leaf with a key; it checks only
        /// that the key exists, not whether its value resolves to empty.
        /// </summary>
        private bool EmptyNodeHasChildMapping(XElement pObj)
        {
            foreach (var item in pObj.Elements())
            {
                var mapping = getElementValueCustom(item);
                if (!string.IsNullOrEmpty(mapping))
                    return true;

                if (item.HasElements)
                {
                    if (EmptyNodeHasChildMapping(item))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Starts a node when at least one of its attributes has a mapping, and writes the mapped attributes.
        /// </summary>
        /// <param name="pObj"></param>
        private bool wroteWrapperNode(XElement pObj)
        {
            var hasWritten = false;
            foreach (var item in pObj.Attributes())
            {
                var mapping = getMapping(item);
                if (mapping != null)
                {
                    if (!hasWritten)
                    {
                        if (string.IsNullOrEmpty(pObj.Name.Namespace.NamespaceName))
                        {
                            writer.WriteStartElement(pObj.Name.LocalName);
                        }
                        else
                        {
                            writer.WriteStartElement(pObj.Name.LocalName, pObj.Name.Namespace.NamespaceName);
                        }
                        hasWritten = true;
                    }

                    writeWrapperNodeAttributes(mapping, item);

                }
            }
            return hasWritten;
        }

        private void writeWrapperNodeAttributes(ValueBinding mapping, XAttribute item)
        {
            string val = mapping.MappingType == ValueBinding.MappingKind.Literal  ? targetMapper.GetMappedValue(mapping.Mapping) : FetchVariableValue(mapping.Mapping);

            // Unlike writeAttributes, an empty resolved value writes nothing here; the default is
            // used only for a null value.
            if(!string.IsNullOrEmpty(mapping.DefaultValue))
            {
                if (val == null)
                {
                    //Add default value if empty.
                    writer.WriteStartAttribute(item.Name.LocalName);
                    writer.WriteString(mapping.DefaultValue);
                    writer.WriteEndAttribute();
                    return;
                }
            }

            if (!string.IsNullOrEmpty(val))
            {
                writer.WriteStartAttribute(item.Name.LocalName);
                writer.WriteString(val);
                writer.WriteEndAttribute();
            }
        }

        /// <summary>
        /// Writes a leaf only when it has a mapped attribute or mapped text; a leaf with neither is
        /// left out. The first mapped attribute or the text writes the start tag, by local name
        /// only, and the tag is closed once.
        /// </summary>
        private void writeElement(XElement pObj)
        {
            bool hasElementAttributes = false;
            string mapping = string.Empty;
            if (!string.IsNullOrEmpty(pObj.Value))
            {
                // Text not starting with '@@' goes through GetMappingValue, so '#4' becomes
                // mappingFields[4] before the row lookup.
                mapping = !pObj.Value.StartsWith("@@")
                    ? GetMappingValue(pObj.Value)
                    : pObj.Value;
            }

            //Check all element attributes
            foreach (var item in pObj.Attributes())
            {
                var binding = getMapping(item);
                if (binding != null)
                {
                    if (!hasElementAttributes)
                    {
                        writer.WriteStartElement(pObj.Name.LocalName);
                        hasElementAttributes = true;
                    }

                    string val = binding.MappingType == ValueBinding.MappingKind.Literal ? targetMapper.GetMappedValue(binding.Mapping) : FetchVariableValue(binding.Mapping);

                    if (!string.IsNullOrEmpty(binding.DefaultValue) && val == null)
                    {
                        //Add default value if base value is empty.
                        writer.WriteStartAttribute(item.Name.LocalName);
                        writer.WriteString(binding.DefaultValue);
                        writer.WriteEndAttribute();
                    }
                    else if (val != null)
                    {
                        writer.WriteStartAttribute(item.Name.LocalName);
                        writer.WriteString(val);
                        writer.WriteEndAttribute();
                    }
                }
            }

            //Map the element value
            if (!string.IsNullOrEmpty(mapping))
            {
                // The '@@' prefix is stripped before the variable lookup, as in
                // getGroupingElement, but no DefaultValue attribute is consulted here.
                string val = mapping.StartsWith("@@")
                    ? FetchVariableValue(mapping.Replace("@@",""))
                    : targetMapper.GetMappedValue(mapping);

                if(!hasElementAttributes)
                {
                    writer.WriteStartElement(pObj.Name.LocalName);
                    hasElementAttributes = true;
                }

                writer.WriteString(val);
                writer.WriteEndElement();
                // Returns early because the element is already closed, skipping the final close
                // below.
                return;
            }

            if(hasElementAttributes)
                writer.WriteEndElement();
        }
    }
}
