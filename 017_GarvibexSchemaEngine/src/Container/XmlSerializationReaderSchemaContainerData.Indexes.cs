/*
 * Rebuilds three index-related schema objects, SysXmlIndex, SysStatistics and SysIndex, from XML
 * by walking the XmlReader held in the base class's Reader property. Each reader method first
 * inspects the current start element's xsi:type and nil markers, then creates a fresh object,
 * passes every attribute except namespace declarations to UnknownNode, and loops over the child
 * elements, matching each by reference against id fields for local name and namespace. Scalar
 * children are converted with XmlConvert and stored once each, while list children are filled by
 * handing every item element to Read133_SysEntry, Read64_SysStatisticsColumn or
 * Read67_SysIndexColumn. Callers must leave the reader on the object's start element, and on every
 * path that returns an object the reader ends just past that element.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Garvibex.SchemaEngine.Container;
    using System.Collections.Generic;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysXmlIndex element, with the reader on its start tag. isNullable lets an
        /// xsi:nil element yield null, and checkType turns on the xsi:type check. Children may come
        /// in any order. Each scalar property is taken from the first matching child, and later
        /// repeats go to UnknownNode, while ReferencedFullTextIndexes may appear several times and
        /// each occurrence appends its entries. For example,
        /// &lt;DataSpaceID&gt;1&lt;/DataSpaceID&gt; followed by
        /// &lt;DataSpaceID&gt;2&lt;/DataSpaceID&gt; leaves DataSpaceId at 1, and the second element
        /// is reported as unknown.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex Read16_SysXMLIndex(bool isNullable, bool checkType) {
            // The xsi:type attribute has to be read here, while the reader still sits on the start
            // tag and its attributes can be reached. After ReadStartElement further down, they are
            // gone. With checkType false, no type is read at all and the check below is skipped.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // ReadNull is asked only when the caller allows null. With isNullable false, an
            // xsi:nil marker is not turned into a null result here, and the element is read as a
            // normal object.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Accepts either no xsi:type at all, or exactly the SysXmlIndex name in the expected
            // namespace. Strings are compared by reference, which matches only because reader
            // names come from the reader's name table, so the id fields must hold those same
            // atomized instances. Any other type name throws the exception built by
            // CreateUnknownTypeException.
            if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id64_SysXMLIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            // The null return comes after the type check. So a nil element that carries a foreign
            // xsi:type still throws rather than yielding null.
            if (isNull) return null;
            // The object is created before any content is read, so an empty element returns it
            // holding only what its constructor set.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // paramsRead holds one flag per scalar child, and the branches below use indexes 1 to
            // 16. Once a flag is set, its branch can no longer match, so a repeated child falls
            // through to UnknownNode instead of overwriting the stored value.
            bool[] paramsRead = new bool[17];
            // Every attribute other than a namespace declaration is passed to UnknownNode along
            // with the new object, so attributes never set a property. Only child elements carry
            // data.
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            // MoveToElement brings the reader back from the last attribute to the element node.
            // The IsEmptyElement test and ReadStartElement below both need to be on that node.
            this.Reader.MoveToElement();
            // A self-closing element has no end tag, so the ReadStartElement and ReadEndElement
            // pair would not fit it. Skip consumes it in one step, and the object is returned with
            // its defaults.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // ReadStartElement steps inside the element. MoveToContent then passes over
            // whitespace, comments and processing instructions, so the loop test first sees a
            // child element or the end tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            // These two counters are handed to CheckReaderCount at the bottom of each pass. That
            // lets the base class notice a pass that no longer moves the reader, instead of
            // looping forever on malformed input.
            int readerCount0 = this.ReaderCount;
            // The loop stops at this element's end tag, or when the input runs out and NodeType
            // becomes None. Each branch consumes a whole child, so end tags of nested elements
            // never reach this test.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // ReferencedFullTextIndexes is tested first and has no paramsRead flag. If it
                    // appears twice, the entries of both wrappers end up in the same list, in
                    // document order.
                    if ((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                        // A wrapper marked xsi:nil is consumed by ReadNull and leaves the list as
                        // it was, neither cleared nor replaced.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // The list is taken from the object as it stands, and this method
                            // never creates it. If the property is null, the whole wrapper is
                            // skipped and its entries are not read.
                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                this.Reader.Skip();
                            }
                            else
                                if (this.Reader.IsEmptyElement) {
                                // A self-closing wrapper adds nothing. Skip consumes it because
                                // there is no separate end tag to read.
                                this.Reader.Skip();
                            }
                            else {
                                // Steps into the wrapper. From here on, each child element is
                                // expected to be one entry, until the wrapper's end tag.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                // This inner loop keeps its own pair of progress counters,
                                // separate from the outer loop's, for CheckReaderCount.
                                int readerCount1 = this.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Only elements whose name matches id4_SysEntry in the
                                        // expected namespace count as entries. Each one is built
                                        // by Read133_SysEntry, with true passed for both flags,
                                        // and the result is appended as returned, so entries keep
                                        // their document order.
                                        if ((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                                this.Reader.Skip();
                                            }
                                            else
                                                a_26_0.Add(this.Read133_SysEntry(true, true));
                                        }
                                        else {
                                            // Any other element inside the wrapper goes to
                                            // UnknownNode with null as the object. The
                                            // expected-names string holds only the item name,
                                            // because a wrapper may contain nothing else.
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        // Text or other non-element nodes inside the wrapper are
                                        // handled the same way, so the inner loop can move past
                                        // them.
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    // Skipping trivia after each item means the loop test sees
                                    // either the next item or the wrapper's end tag.
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's end tag, which returns the outer loop to
                                // the object's remaining children.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Scalars are tried in a fixed chain, but their order in the XML does not
                        // matter, since every pass starts again at the top. DataSpaceID text goes
                        // through XmlConvert.ToInt32, so "12" gives 12, "1.5" throws a
                        // FormatException, and "3000000000" throws an OverflowException.
                        if (!paramsRead[1] && (object)(this.Reader.LocalName) == (object)(this.id112_DataSpaceID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                            o.DataSpaceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (!paramsRead[2] && (object)(this.Reader.LocalName) == (object)(this.id276_IndexID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                // IndexID uses flag 2 and the same Int32 conversion. Its value
                                // lands in IndexId, and a second IndexID child is left to
                                // UnknownNode.
                                o.IndexId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if (!paramsRead[3] && (object)(this.Reader.LocalName) == (object)(this.id5_Name) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                    // Name is stored as the raw element text, with no conversion
                                    // or trimming. ReadElementString expects text-only content, so
                                    // a Name element containing a child element throws.
                                    o.Name = this.Reader.ReadElementString();
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (!paramsRead[4] && (object)(this.Reader.LocalName) == (object)(this.id106_ObjectID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                        // ObjectID uses flag 4 and the same Int32 parsing as the
                                        // other identifiers.
                                        o.ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if (!paramsRead[5] && (object)(this.Reader.LocalName) == (object)(this.id277_IsUnique) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            // XmlConvert.ToBoolean accepts only true, false, 1 and
                                            // 0, after trimming surrounding whitespace. So "1"
                                            // sets IsUnique, while "True" or "yes" throws a
                                            // FormatException.
                                            o.IsUnique = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if (!paramsRead[6] && (object)(this.Reader.LocalName) == (object)(this.id278_IgnoreDupKey) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                // IgnoreDupKey is parsed with the same boolean rules
                                                // as IsUnique, under flag 6.
                                                o.IgnoreDupKey = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (!paramsRead[7] && (object)(this.Reader.LocalName) == (object)(this.id279_FillFactor) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                    // FillFactor is parsed with ToByte, which limits it
                                                    // to 0 through 255. For example, "80" stores 80,
                                                    // while "256" or "-1" throws an OverflowException.
                                                    o.FillFactor = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if (!paramsRead[8] && (object)(this.Reader.LocalName) == (object)(this.id280_IsPadded) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                        // IsPadded, IsDisabled, AllowRowLocks and
                                                        // AllowPageLocks, on flags 8 to 11, are all plain
                                                        // boolean children.
                                                        o.IsPadded = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if (!paramsRead[9] && (object)(this.Reader.LocalName) == (object)(this.id158_IsDisabled) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                            o.IsDisabled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if (!paramsRead[10] && (object)(this.Reader.LocalName) == (object)(this.id281_AllowRowLocks) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                o.AllowRowLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if (!paramsRead[11] && (object)(this.Reader.LocalName) == (object)(this.id282_AllowPageLocks) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                    o.AllowPageLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if (!paramsRead[12] && (object)(this.Reader.LocalName) == (object)(this.id283_UsingXmlIndexID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                        // UsingXmlIndexID is another Int32 child, under flag
                                                                        // 12, with the same overflow and format limits as
                                                                        // DataSpaceID.
                                                                        o.UsingXmlIndexID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if (!paramsRead[13] && (object)(this.Reader.LocalName) == (object)(this.id284_SecondaryType) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                            // SecondaryType text is passed to
                                                                            // Read15_XMLIndexSecondaryType, and that method's
                                                                            // result is stored. How the string maps to a value
                                                                            // is decided there.
                                                                            o.SecondaryType = this.Read15_XMLIndexSecondaryType(this.Reader.ReadElementString());
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if (!paramsRead[14] && (object)(this.Reader.LocalName) == (object)(this.id285_HasFilter) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                // HasFilter and FilterDefinition are read
                                                                                // independently. Nothing here ties a filter text to
                                                                                // HasFilter being true.
                                                                                o.HasFilter = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                if (!paramsRead[15] && (object)(this.Reader.LocalName) == (object)(this.id286_FilterDefinition) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                    // FilterDefinition is kept as raw text, exactly as
                                                                                    // ReadElementString returns it.
                                                                                    o.FilterDefinition = this.Reader.ReadElementString();
                                                                                    paramsRead[15] = true;
                                                                                }
                                                                                else {
                                                                                    if (!paramsRead[16] && (object)(this.Reader.LocalName) == (object)(this.id116_ColumnID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                        // ColumnID, under flag 16, is the last scalar in the
                                                                                        // chain before the fallback.
                                                                                        o.ColumnID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                                                        paramsRead[16] = true;
                                                                                    }
                                                                                    else {
                                                                                        // Reached by any element that matches none of the
                                                                                        // names, or whose flag is already set. The string
                                                                                        // lists all seventeen expected children for the
                                                                                        // unknown-node report. For example, a second
                                                                                        // IsUnique element lands here because paramsRead[5]
                                                                                        // was set by the first.
                                                                                        this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :IsUnique, :IgnoreDupKey, :FillFactor, :IsPadded, :IsDisabled, :AllowRowLocks, :AllowPageLocks, :UsingXmlIndexID, :SecondaryType, :HasFilter, :FilterDefinition, :ColumnID");
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else {
                    // Non-element nodes directly inside the object, such as stray text, are handed
                    // to UnknownNode with the object. This lets the outer loop move past them.
                    this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :IsUnique, :IgnoreDupKey, :FillFactor, :IsPadded, :IsDisabled, :AllowRowLocks, :AllowPageLocks, :UsingXmlIndexID, :SecondaryType, :HasFilter, :FilterDefinition, :ColumnID");
                }
                this.Reader.MoveToContent();
                // Compares the reader's progress against the last pass and resets the counters for
                // the next one.
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the object's own end tag, so the caller's reader is left on whatever
            // follows this element.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysStatistics element by the same steps as Read16_SysXMLIndex: type and nil
        /// check, attributes passed to UnknownNode, then a child loop with first-occurrence
        /// scalars. It shares the ReferencedFullTextIndexes handling and the DataSpaceID, IndexID,
        /// Name and ObjectID children. It adds statistics-specific flags and fills
        /// StatisticsColumns from SysStatisticsColumn items.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics Read65_SysStatistics(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // The xsi:type, if present, must be the SysStatistics name in the expected namespace.
            // Any other name throws before any object is made.
            if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id63_SysStatistics && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            // As in the other readers, a nil element returns null only after its xsi:type has
            // passed the check.
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // StatisticsColumns is created here if the constructor left it null. So every returned
            // object has a list, even when the element is empty or has no StatisticsColumns child.
            if (o.StatisticsColumns == null) {
                o.StatisticsColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> a_69 = o.StatisticsColumns;
            // Flags 1 to 11 cover the scalar children. StatisticsColumns, like
            // ReferencedFullTextIndexes, has no flag and may repeat.
            bool[] paramsRead = new bool[13];
            // Attributes carry no data for this object. Each one that is not a namespace
            // declaration is reported through UnknownNode.
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            // An empty element skips the child loop and returns the object with its column list
            // created but empty.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = this.ReaderCount;
            // Same loop shape as in Read16_SysXMLIndex. It exits at this element's end tag or at
            // the end of input, and each child branch consumes its whole element.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // ReferencedFullTextIndexes wrappers append to the object's existing list.
                    // They are skipped entirely when that list is null, because this method does
                    // not create it.
                    if ((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                this.Reader.Skip();
                            }
                            else
                                if (this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations3 = 0;
                                int readerCount3 = this.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Each SysEntry item comes from Read133_SysEntry and is
                                        // appended in the order read. Anything else inside the
                                        // wrapper goes to UnknownNode with no owner object.
                                        if ((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                                this.Reader.Skip();
                                            }
                                            else
                                                a_26_0.Add(this.Read133_SysEntry(true, true));
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations3, ref readerCount3);
                                }
                                // Ends the wrapper, so the outer loop resumes with the next child
                                // of the statistics element.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // DataSpaceID, IndexID, Name and ObjectID use flags 1 to 4, with the same
                        // conversions as in the index readers.
                        if (!paramsRead[1] && (object)(this.Reader.LocalName) == (object)(this.id112_DataSpaceID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                            o.DataSpaceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (!paramsRead[2] && (object)(this.Reader.LocalName) == (object)(this.id276_IndexID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                o.IndexId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if (!paramsRead[3] && (object)(this.Reader.LocalName) == (object)(this.id5_Name) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                    o.Name = this.Reader.ReadElementString();
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (!paramsRead[4] && (object)(this.Reader.LocalName) == (object)(this.id106_ObjectID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                        o.ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        // StatsID, under flag 5, is parsed as Int32, so
                                        // non-integer or out-of-range text throws.
                                        if (!paramsRead[5] && (object)(this.Reader.LocalName) == (object)(this.id287_StatsID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            o.StatsID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            // AutoCreated, UserCreated and NoRecompute, on flags 6
                                            // to 8, are boolean children following
                                            // XmlConvert.ToBoolean's true, false, 1 and 0 forms.
                                            if (!paramsRead[6] && (object)(this.Reader.LocalName) == (object)(this.id288_AutoCreated) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                o.AutoCreated = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (!paramsRead[7] && (object)(this.Reader.LocalName) == (object)(this.id289_UserCreated) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                    o.UserCreated = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if (!paramsRead[8] && (object)(this.Reader.LocalName) == (object)(this.id290_NoRecompute) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                        o.NoRecompute = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        // Flag numbers belong to each method alone.
                                                        // HasFilter is flag 9 here, but a different index in
                                                        // the other readers.
                                                        if (!paramsRead[9] && (object)(this.Reader.LocalName) == (object)(this.id285_HasFilter) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                            o.HasFilter = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if (!paramsRead[10] && (object)(this.Reader.LocalName) == (object)(this.id286_FilterDefinition) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                // FilterDefinition is stored as the element's raw
                                                                // text.
                                                                o.FilterDefinition = this.Reader.ReadElementString();
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                // IsIndexStatistics, under flag 11, is the last
                                                                // scalar before the StatisticsColumns check.
                                                                if (!paramsRead[11] && (object)(this.Reader.LocalName) == (object)(this.id291_IsIndexStatistics) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                    o.IsIndexStatistics = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    // StatisticsColumns has no flag, so every occurrence
                                                                    // appends to the same list and nothing clears it in
                                                                    // between. For example, two wrappers holding 2 and 3
                                                                    // columns leave 5 items.
                                                                    if ((object)(this.Reader.LocalName) == (object)(this.id292_StatisticsColumns) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                        // A nil wrapper is consumed by ReadNull and adds
                                                                        // nothing. The list created earlier stays in place.
                                                                        if (!ReadNull()) {
                                                                            // The list is ensured again right before use. So,
                                                                            // unlike ReferencedFullTextIndexes, this wrapper's
                                                                            // items are not dropped for lack of a list.
                                                                            if (o.StatisticsColumns == null) {
                                                                                o.StatisticsColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>();
                                                                            }
                                                                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> a_69_0 = o.StatisticsColumns;
                                                                            if (a_69_0 == null) {
                                                                                this.Reader.Skip();
                                                                            }
                                                                            else
                                                                                if (this.Reader.IsEmptyElement) {
                                                                                // A self-closing wrapper contributes no columns and
                                                                                // is consumed by Skip.
                                                                                this.Reader.Skip();
                                                                            }
                                                                            else {
                                                                                this.Reader.ReadStartElement();
                                                                                this.Reader.MoveToContent();
                                                                                int whileIterations4 = 0;
                                                                                int readerCount4 = this.ReaderCount;
                                                                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                                                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                                                                        // Only elements named by id210_SysStatisticsColumn
                                                                                        // count as columns. Each is built by
                                                                                        // Read64_SysStatisticsColumn, with true for both
                                                                                        // flags, and appended in document order.
                                                                                        if ((object)(this.Reader.LocalName) == (object)(this.id210_SysStatisticsColumn) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>)a_69_0) == null) {
                                                                                                this.Reader.Skip();
                                                                                            }
                                                                                            else
                                                                                                a_69_0.Add(this.Read64_SysStatisticsColumn(true, true));
                                                                                        }
                                                                                        else {
                                                                                            // Other elements inside the wrapper are reported
                                                                                            // with no owner object, and the lone expected name
                                                                                            // is SysStatisticsColumn.
                                                                                            this.UnknownNode(null, ":SysStatisticsColumn");
                                                                                        }
                                                                                    }
                                                                                    else {
                                                                                        this.UnknownNode(null, ":SysStatisticsColumn");
                                                                                    }
                                                                                    this.Reader.MoveToContent();
                                                                                    // The column loop has its own progress counters,
                                                                                    // separate from the outer loop's pair.
                                                                                    this.CheckReaderCount(ref whileIterations4, ref readerCount4);
                                                                                }
                                                                                // Consumes the StatisticsColumns end tag, so
                                                                                // scanning continues among the statistics element's
                                                                                // children.
                                                                                this.ReadEndElement();
                                                                            }
                                                                        }
                                                                    }
                                                                    else {
                                                                        // Reached by any unrecognized element or repeated
                                                                        // scalar. The list names the thirteen children this
                                                                        // reader accepts.
                                                                        this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :StatsID, :AutoCreated, :UserCreated, :NoRecompute, :HasFilter, :FilterDefinition, :IsIndexStatistics, :StatisticsColumns");
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else {
                    // Stray non-element content directly under the statistics element is handed to
                    // UnknownNode together with the object.
                    this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :StatsID, :AutoCreated, :UserCreated, :NoRecompute, :HasFilter, :FilterDefinition, :IsIndexStatistics, :StatisticsColumns");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the statistics element's end tag, so the reader is left after the whole
            // element.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysIndex element with the same protocol as the two readers above. It carries
        /// the widest set of scalar children, including clustering, key, uniqueness, locking,
        /// filter and compression settings, and it collects SysIndexColumn items into IndexColumns.
        /// Each scalar keeps its first occurrence only, while both list children may repeat and
        /// accumulate.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex Read68_SysIndex(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // The optional xsi:type must name SysIndex in the expected namespace, or
            // CreateUnknownTypeException's result is thrown.
            if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id62_SysIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            // A nil element yields null here, after the type check and before any object exists.
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // IndexColumns is created if the constructor left it null, so every returned SysIndex
            // has a column list, possibly empty.
            if (o.IndexColumns == null) {
                o.IndexColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> a_68 = o.IndexColumns;
            // The flags used below run from 1 to 21, one per scalar child. IndexColumns and
            // ReferencedFullTextIndexes are not flagged.
            bool[] paramsRead = new bool[23];
            // Attributes are not mapped to any property. Each one that is not a namespace
            // declaration is passed to UnknownNode with the object.
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            // A self-closing element returns the object with defaults and an empty IndexColumns
            // list.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations5 = 0;
            int readerCount5 = this.ReaderCount;
            // The outer loop runs until this element's end tag or the end of input, and each pass
            // consumes exactly one child or one unknown node.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Same ReferencedFullTextIndexes handling as above: entries append to the
                    // object's list across occurrences, and a nil wrapper leaves that list
                    // unchanged.
                    if ((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // When the object's list is null, the wrapper is skipped and its
                            // entries are lost, because this reader never creates that list.
                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                this.Reader.Skip();
                            }
                            else
                                if (this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations6 = 0;
                                int readerCount6 = this.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Entries must match id4_SysEntry. Each is built by
                                        // Read133_SysEntry and appended, and other content in the
                                        // wrapper goes to UnknownNode.
                                        if ((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_26_0) == null) {
                                                this.Reader.Skip();
                                            }
                                            else
                                                a_26_0.Add(this.Read133_SysEntry(true, true));
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations6, ref readerCount6);
                                }
                                // Closes the wrapper so the outer loop can take the next child of
                                // the index element.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // DataSpaceID, IndexID, Name and ObjectID again take flags 1 to 4 and the
                        // same conversions.
                        if (!paramsRead[1] && (object)(this.Reader.LocalName) == (object)(this.id112_DataSpaceID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                            o.DataSpaceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (!paramsRead[2] && (object)(this.Reader.LocalName) == (object)(this.id276_IndexID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                o.IndexId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if (!paramsRead[3] && (object)(this.Reader.LocalName) == (object)(this.id5_Name) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                    o.Name = this.Reader.ReadElementString();
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (!paramsRead[4] && (object)(this.Reader.LocalName) == (object)(this.id106_ObjectID) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                        o.ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        // IsClustered, IsUnique and IgnoreDupKey, on flags 5 to 7,
                                        // are boolean children. Text other than true, false, 1 or
                                        // 0 throws.
                                        if (!paramsRead[5] && (object)(this.Reader.LocalName) == (object)(this.id293_IsClustered) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                            o.IsClustered = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if (!paramsRead[6] && (object)(this.Reader.LocalName) == (object)(this.id277_IsUnique) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                o.IsUnique = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (!paramsRead[7] && (object)(this.Reader.LocalName) == (object)(this.id278_IgnoreDupKey) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                    o.IgnoreDupKey = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    // IsPrimaryKey and IsUniqueConstraint are read
                                                    // independently. Nothing here checks that they agree
                                                    // with IsUnique.
                                                    if (!paramsRead[8] && (object)(this.Reader.LocalName) == (object)(this.id294_IsPrimaryKey) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                        o.IsPrimaryKey = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if (!paramsRead[9] && (object)(this.Reader.LocalName) == (object)(this.id295_IsUniqueConstraint) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                            o.IsUniqueConstraint = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if (!paramsRead[10] && (object)(this.Reader.LocalName) == (object)(this.id279_FillFactor) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                // FillFactor here uses flag 10 and the same byte
                                                                // range of 0 to 255. "100" stores 100, and "300"
                                                                // throws an OverflowException.
                                                                o.FillFactor = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if (!paramsRead[11] && (object)(this.Reader.LocalName) == (object)(this.id280_IsPadded) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                    // IsPadded, IsDisabled and IsHypothetical, on flags
                                                                    // 11 to 13, follow the same boolean parsing.
                                                                    o.IsPadded = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if (!paramsRead[12] && (object)(this.Reader.LocalName) == (object)(this.id158_IsDisabled) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                        o.IsDisabled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if (!paramsRead[13] && (object)(this.Reader.LocalName) == (object)(this.id296_IsHypothetical) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                            o.IsHypothetical = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if (!paramsRead[14] && (object)(this.Reader.LocalName) == (object)(this.id281_AllowRowLocks) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                // AllowRowLocks and AllowPageLocks take flags 14 and
                                                                                // 15 in this reader.
                                                                                o.AllowRowLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                if (!paramsRead[15] && (object)(this.Reader.LocalName) == (object)(this.id282_AllowPageLocks) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                    o.AllowPageLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                    paramsRead[15] = true;
                                                                                }
                                                                                else {
                                                                                    if (!paramsRead[16] && (object)(this.Reader.LocalName) == (object)(this.id285_HasFilter) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                        // HasFilter and FilterDefinition take flags 16 and
                                                                                        // 17. The filter text is stored raw.
                                                                                        o.HasFilter = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                        paramsRead[16] = true;
                                                                                    }
                                                                                    else {
                                                                                        if (!paramsRead[17] && (object)(this.Reader.LocalName) == (object)(this.id286_FilterDefinition) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                            o.FilterDefinition = this.Reader.ReadElementString();
                                                                                            paramsRead[17] = true;
                                                                                        }
                                                                                        else {
                                                                                            if (!paramsRead[18] && (object)(this.Reader.LocalName) == (object)(this.id297_StatisticsNorecompute) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                // StatisticsNorecompute, under flag 18, is a boolean
                                                                                                // child.
                                                                                                o.StatisticsNorecompute = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                                paramsRead[18] = true;
                                                                                            }
                                                                                            else {
                                                                                                if (!paramsRead[19] && (object)(this.Reader.LocalName) == (object)(this.id231_DataCompression) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                    // DataCompression text is passed to
                                                                                                    // Read66_DataCompression, whose result is stored.
                                                                                                    // Which strings it accepts is decided there.
                                                                                                    o.DataCompression = this.Read66_DataCompression(this.Reader.ReadElementString());
                                                                                                    paramsRead[19] = true;
                                                                                                }
                                                                                                else {
                                                                                                    if (!paramsRead[20] && (object)(this.Reader.LocalName) == (object)(this.id298_IsUserIndex) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                        // IsUserIndex, under flag 20, is a boolean child.
                                                                                                        o.IsUserIndex = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                                        paramsRead[20] = true;
                                                                                                    }
                                                                                                    else {
                                                                                                        if (!paramsRead[21] && (object)(this.Reader.LocalName) == (object)(this.id298_IsColumnStore) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                            // IsColumnStore, under flag 21, is the last scalar
                                                                                                            // tested before the IndexColumns branch.
                                                                                                            o.IsColumnStore = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                                            paramsRead[21] = true;
                                                                                                        }
                                                                                                        else {
                                                                                                            // IndexColumns has no flag, so repeated wrappers
                                                                                                            // keep appending SysIndexColumn items to one list.
                                                                                                            // For example, wrappers with 1 and 2 columns leave 3
                                                                                                            // items in document order.
                                                                                                            if ((object)(this.Reader.LocalName) == (object)(this.id299_IndexColumns) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                                // A nil IndexColumns wrapper is consumed by ReadNull
                                                                                                                // and leaves the existing list alone.
                                                                                                                if (!ReadNull()) {
                                                                                                                    // The list is ensured again just before use, so its
                                                                                                                    // items are read rather than skipped.
                                                                                                                    if (o.IndexColumns == null) {
                                                                                                                        o.IndexColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>();
                                                                                                                    }
                                                                                                                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> a_68_0 = o.IndexColumns;
                                                                                                                    if (a_68_0 == null) {
                                                                                                                        this.Reader.Skip();
                                                                                                                    }
                                                                                                                    else
                                                                                                                        if (this.Reader.IsEmptyElement) {
                                                                                                                        // A self-closing IndexColumns wrapper adds no
                                                                                                                        // columns.
                                                                                                                        this.Reader.Skip();
                                                                                                                    }
                                                                                                                    else {
                                                                                                                        this.Reader.ReadStartElement();
                                                                                                                        this.Reader.MoveToContent();
                                                                                                                        int whileIterations7 = 0;
                                                                                                                        int readerCount7 = this.ReaderCount;
                                                                                                                        while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement & this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                                                                                                            if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                                                                                                                // Column elements must match id209_SysIndexColumn.
                                                                                                                                // Each is built by Read67_SysIndexColumn, with true
                                                                                                                                // for both flags, and appended as returned.
                                                                                                                                if ((object)(this.Reader.LocalName) == (object)(this.id209_SysIndexColumn) && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)) {
                                                                                                                                    if (((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>)a_68_0) == null) {
                                                                                                                                        this.Reader.Skip();
                                                                                                                                    }
                                                                                                                                    else
                                                                                                                                        a_68_0.Add(this.Read67_SysIndexColumn(true, true));
                                                                                                                                }
                                                                                                                                else {
                                                                                                                                    // Unexpected elements inside the column wrapper are
                                                                                                                                    // reported with no owner, and the expected name
                                                                                                                                    // given is SysIndexColumn.
                                                                                                                                    this.UnknownNode(null, ":SysIndexColumn");
                                                                                                                                }
                                                                                                                            }
                                                                                                                            else {
                                                                                                                                this.UnknownNode(null, ":SysIndexColumn");
                                                                                                                            }
                                                                                                                            this.Reader.MoveToContent();
                                                                                                                            // The column loop checks its own progress with its
                                                                                                                            // own counters, apart from the outer loop's.
                                                                                                                            this.CheckReaderCount(ref whileIterations7, ref readerCount7);
                                                                                                                        }
                                                                                                                        // Consumes the IndexColumns end tag, and scanning
                                                                                                                        // continues among the index element's children.
                                                                                                                        this.ReadEndElement();
                                                                                                                    }
                                                                                                                }
                                                                                                            }
                                                                                                            else {
                                                                                                                // Reached by any unrecognized element or any scalar
                                                                                                                // already read. The string of expected names is
                                                                                                                // passed along for the unknown-node report.
                                                                                                                this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :IsClustered, :IsUnique, :IgnoreDupKey, :IsPrimaryKey, :IsUniqueConstraint, :FillFactor, :IsPadded, :IsDisabled, :IsHypothetical, :AllowRowLocks, :AllowPageLocks, :HasFilter, :FilterDefinition, :StatisticsNorecompute, :DataCompression, :IsUserIndex, :IndexColumns");
                                                                                                            }
                                                                                                        }
                                                                                                    }
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else {
                    // Non-element nodes directly inside the index element are handed to
                    // UnknownNode with the object, so the loop can move past them.
                    this.UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :IsClustered, :IsUnique, :IgnoreDupKey, :IsPrimaryKey, :IsUniqueConstraint, :FillFactor, :IsPadded, :IsDisabled, :IsHypothetical, :AllowRowLocks, :AllowPageLocks, :HasFilter, :FilterDefinition, :StatisticsNorecompute, :DataCompression, :IsUserIndex, :IndexColumns");
                }
                this.Reader.MoveToContent();
                // Checks that this pass moved the reader, then records the new position for the
                // next check.
                this.CheckReaderCount(ref whileIterations5, ref readerCount5);
            }
            // Consumes the index element's end tag. The caller then continues from the node after
            // the whole SysIndex element.
            this.ReadEndElement();
            return o;
        }
    }
}
