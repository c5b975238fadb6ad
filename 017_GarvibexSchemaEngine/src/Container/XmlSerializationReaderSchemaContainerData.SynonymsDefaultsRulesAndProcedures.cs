/*
 * Deserializes four kinds of schema object (synonym, default, rule and stored procedure) from XML
 * into new concrete objects, as part of a partial XmlSerializationReader subclass. Each method
 * first runs the optional xsi:type check and xsi:nil handling, passes stray attributes to
 * UnknownNode, then loops over child elements in any order. It matches each child's name by
 * reference against the shared id fields, assigns scalar properties and appends SysEntry items,
 * read by Read133_SysEntry, to the object's existing ReferencedFullTextIndexes list. A caller must
 * leave the base Reader on the element's start tag; on a normal return the reader sits past that
 * element.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Diagnostics.CodeAnalysis;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Xml;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Garvibex.SchemaEngine.SchemaElements;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysSynonym element at the reader's current position and returns the filled
        /// object, or null when isNullable is true and the element carries xsi:nil. Passing false
        /// for checkType turns off the xsi:type test entirely.
        /// </summary>
        SysSynonym Read17_SysSynonym(bool isNullable, bool checkType) {
            // GetXsiType gives null when the element has no xsi:type attribute, and the test below
            // accepts null as meaning the declared type.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // When the element is nil, ReadNull also consumes it, so the null return further down
            // leaves the reader already past the element.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Names are compared as object references, not by content, so a match needs the reader
            // to hand back the same string instance held in the id field. An xsi:type naming any
            // other type or namespace throws, even when the element was nil.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id98_SysSynonym) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            // A nil element yields null only after the type check above has passed.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym();
            System.Collections.Generic.List<SysEntry> p = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
            // Each flag marks a scalar child as already read, so a second Name element is not
            // assigned again but falls through to UnknownNode.
            bool[] paramsRead = new bool[6];
            // SysSynonym takes no attributes, so each attribute other than a namespace declaration
            // goes to UnknownNode with the object instead of aborting the read.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            // Returns from the attribute list to the element node; IsEmptyElement and
            // ReadStartElement below would otherwise act on the last attribute visited.
            this.Reader.MoveToElement();
            // A self-closing element such as <SysSynonym/> has no children, so Skip consumes it
            // and the object comes back with only what its constructor set.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // ReadStartElement consumes the opening tag, and MoveToContent passes over whitespace,
            // comments and processing instructions so the loop starts on the first real child.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // These two counters are handed to CheckReaderCount after every pass, so the base
            // class can compare the reader's position from one pass to the next.
            int whileIterations2 = 0;
            int readerCount2 = base.ReaderCount;
            // Children may come in any order because each pass tests the current node against
            // every known name; the loop ends at the parent's end tag or, on truncated input, when
            // the reader has no node left (None).
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The collection element has no paramsRead flag, so two
                    // ReferencedFullTextIndexes elements both append to the same list.
                    if (((object) this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                        // A nil collection element is consumed by ReadNull and leaves the list as
                        // it was.
                        if (!ReadNull()) {
                            // Entries go into the list the property already holds; this code never
                            // assigns a new list, so anything already in it stays ahead of the
                            // entries read here.
                            System.Collections.Generic.List<SysEntry> referencedIndexes = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
                            // With no list to fill, the whole element and its children are
                            // skipped; an empty <ReferencedFullTextIndexes/> is skipped the same
                            // way and adds nothing.
                            if ((referencedIndexes == null) || (this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                // The inner loop mirrors the outer one but accepts only SysEntry
                                // children in the same namespace as every other name here.
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) this.Reader.LocalName == (object)id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                                            // Each SysEntry is read by Read133_SysEntry with true
                                            // for both isNullable and checkType, and its result is
                                            // appended in document order.
                                            if ((object)(referencedIndexes) == null) this.Reader.Skip();
                                            else referencedIndexes.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            // Any other element inside the collection is reported
                                            // against no object, with SysEntry as the expected
                                            // name; UnknownNode consumes it so the inner loop can
                                            // continue.
                                            UnknownNode((object)null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        // Stray text inside the collection takes the same route as
                                        // an unexpected element.
                                        UnknownNode((object)null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the collection's end tag so the outer loop resumes on
                                // the next child of SysSynonym.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Each scalar branch fires only while its flag is unset. ReadElementString
                        // returns the element's text and moves past it, throws if the element has
                        // child elements, and gives an empty string for <Name/>.
                        if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)id5_Name) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)id106_ObjectID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // XmlConvert.ToInt32 trims surrounding whitespace and accepts a
                            // leading sign, so " 42 " gives 42, while "4.2" or "2147483648" throws
                            // and aborts the whole read.
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)id119_PrincipalID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // PrincipalID follows the same integer rules as ObjectID.
                            o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)id127_SchemaID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // SchemaID is parsed the same way, and a second SchemaID child is not
                            // parsed but reported.
                            o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)id133_BaseObjectName) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // BaseObjectName is kept as the element's decoded text, with no
                            // parsing or trimming.
                            o.BaseObjectName = Reader.ReadElementString();
                            paramsRead[5] = true;
                        }
                        else {
                            // An element with an unknown name, or a repeat of a scalar already
                            // read, is reported with the list of expected names and consumed, so
                            // it does not stop the read.
                            UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :BaseObjectName");
                        }
                    }
                }
                else {
                    // Non-element content between children, such as stray text, is reported and
                    // consumed in the same way.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :BaseObjectName");
                }
                // Moves past whitespace to the next content node before the progress check, so the
                // next pass starts on a node it can classify.
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the closing SysSynonym tag and returns the object to the caller, with the
            // reader on whatever follows.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysDefault element with the same nil, xsi:type, attribute and child-loop
        /// handling as Read17_SysSynonym. It shares the Name, ObjectID, PrincipalID and SchemaID
        /// children and the ReferencedFullTextIndexes collection, and adds the Definition text plus
        /// five boolean flags, held in paramsRead slots 1 to 10.
        /// </summary>
        SysDefault Read19_SysDefault(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Only xsi:type SysDefault in the id2_Item namespace, or no xsi:type at all, passes;
            // anything else throws before any child is read.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id97_SysDefault) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            // A nil SysDefault is already consumed by ReadNull, so returning here leaves the
            // reader correctly placed.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault();
            System.Collections.Generic.List<SysEntry> p = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
            // Eleven slots cover the ten scalar children, each readable once.
            bool[] paramsRead = new bool[11];
            // Attributes are never mapped to properties here; each non-namespace attribute is
            // reported and ignored.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            // <SysDefault/> produces an object whose flags and identifiers keep their constructor
            // values, since no child is read.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = base.ReaderCount;
            // The outer loop processes one child per pass, and the progress counters are updated
            // at the end of each pass.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Full-text index references use the same nested read as in Read17_SysSynonym,
                    // appending to the list the new object already holds.
                    if (((object) this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<SysEntry> referencedIndexes = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
                            // A missing list or an empty collection element is skipped whole, so
                            // no SysEntry is read and none is lost from the list.
                            if ((referencedIndexes == null) || (this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) this.Reader.LocalName == (object)id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                                            // Each SysEntry child is appended in document order;
                                            // other children of the collection are reported with
                                            // SysEntry as the expected name.
                                            if ((object)(referencedIndexes) == null) this.Reader.Skip();
                                            else referencedIndexes.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            UnknownNode((object)null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode((object)null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the collection's end tag before the outer loop moves
                                // on.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // A second Name is not assigned; it falls to the final else and is
                        // reported.
                        if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)id5_Name) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)id106_ObjectID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)id119_PrincipalID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)id127_SchemaID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)id134_Definition) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // Definition holds the element's text with XML escapes already
                            // decoded, so "a &lt; b" arrives as "a < b".
                            o.Definition = Reader.ReadElementString();
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object) this.Reader.LocalName == (object)id131_UsesAnsiNulls) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // XmlConvert.ToBoolean accepts only "true", "false", "1" and "0" after
                            // trimming whitespace, and is case-sensitive: "1" gives true, while
                            // "True" or "yes" throws a FormatException that aborts the read.
                            o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else if (!paramsRead[7] && ((object) this.Reader.LocalName == (object)id135_UsesQuotedIdentifier) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // UsesQuotedIdentifier follows the same boolean rules as
                            // UsesAnsiNulls.
                            o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[7] = true;
                        }
                        else if (!paramsRead[8] && ((object) this.Reader.LocalName == (object)id136_IsSchemaBound) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // IsSchemaBound is parsed with the same boolean rules.
                            o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[8] = true;
                        }
                        else if (!paramsRead[9] && ((object) this.Reader.LocalName == (object)id137_ContainsFullTextIndexReference) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // ContainsFullTextIndexReference is set only from this element's text;
                            // reading the ReferencedFullTextIndexes list does not change it.
                            o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[9] = true;
                        }
                        else if (!paramsRead[10] && ((object) this.Reader.LocalName == (object)id138_IsUserDefault) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // IsUserDefault, in slot 10, is the one flag that sets this reader
                            // apart from Read20_SysRule.
                            o.IsUserDefault = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[10] = true;
                        }
                        else {
                            // The expected-name list passed here covers every child this method
                            // recognises.
                            UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsUserDefault");
                        }
                    }
                }
                else {
                    // Non-element content at this level is reported against the SysDefault object.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsUserDefault");
                }
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the closing SysDefault tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysRule element with the same steps and children as Read19_SysDefault, except
        /// that the last boolean flag sets IsUserRule instead of IsUserDefault.
        /// </summary>
        SysRule Read20_SysRule(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Accepts no xsi:type, or exactly SysRule in the id2_Item namespace, and throws
            // otherwise.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id96_SysRule) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            // A nil element returns null after the type check.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule();
            System.Collections.Generic.List<SysEntry> p = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
            // Slots 1 to 10 track the ten scalar children, so each is assigned at most once.
            bool[] paramsRead = new bool[11];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            // An empty <SysRule/> is consumed and returned with constructor defaults.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = base.ReaderCount;
            // As in the other readers, children may arrive in any order.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (((object) this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                        if (!ReadNull()) {
                            // Entries are added to the SysRule's own list instance.
                            System.Collections.Generic.List<SysEntry> referencedIndexes = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
                            if ((referencedIndexes == null) || (this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) this.Reader.LocalName == (object)id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                                            // SysEntry children are read with nil and type
                                            // checking on and appended in document order.
                                            if ((object)(referencedIndexes) == null) this.Reader.Skip();
                                            else referencedIndexes.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            UnknownNode((object)null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode((object)null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Closes the collection so the outer loop continues with the next
                                // SysRule child.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)id5_Name) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)id106_ObjectID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // A non-integer ObjectID such as "abc" throws a FormatException from
                            // XmlConvert, ending the read of the whole document.
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)id119_PrincipalID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)id127_SchemaID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)id134_Definition) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // The rule's Definition is stored as decoded text, unparsed.
                            o.Definition = Reader.ReadElementString();
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object) this.Reader.LocalName == (object)id131_UsesAnsiNulls) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // "0" gives false and "1" gives true; any other spelling throws.
                            o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else if (!paramsRead[7] && ((object) this.Reader.LocalName == (object)id135_UsesQuotedIdentifier) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[7] = true;
                        }
                        else if (!paramsRead[8] && ((object) this.Reader.LocalName == (object)id136_IsSchemaBound) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[8] = true;
                        }
                        else if (!paramsRead[9] && ((object) this.Reader.LocalName == (object)id137_ContainsFullTextIndexReference) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[9] = true;
                        }
                        else if (!paramsRead[10] && ((object) this.Reader.LocalName == (object)id139_IsUserRule) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // IsUserRule uses slot 10, the last one allocated.
                            o.IsUserRule = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[10] = true;
                        }
                        else {
                            // Unknown or repeated children are reported with the expected names
                            // and skipped.
                            UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsUserRule");
                        }
                    }
                }
                else {
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsUserRule");
                }
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the closing SysRule tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysStoredProcedure element with the same steps as Read19_SysDefault, adding
        /// IsRecompiled, NullOnNullInput, ExecuteAsPrincipalID, IsUserProcedure and
        /// UsesNativeCompilation to the shared children, in paramsRead slots 1 to 14.
        /// </summary>
        SysStoredProcedure Read33_SysStoredProcedure(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Accepts no xsi:type, or exactly SysStoredProcedure in the id2_Item namespace, and
            // throws otherwise.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id95_SysStoredProcedure) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            // A nil element returns null after the type check.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure();
            System.Collections.Generic.List<SysEntry> p = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
            // Fifteen slots cover the fourteen scalar children, each readable once.
            bool[] paramsRead = new bool[15];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            // <SysStoredProcedure/> yields an object with constructor defaults.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = base.ReaderCount;
            // The loop keeps the same order-free matching, now over fifteen names counting the
            // collection.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (((object) this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                        if (!ReadNull()) {
                            // SysEntry items are appended to the procedure's existing list.
                            System.Collections.Generic.List<SysEntry> referencedIndexes = (System.Collections.Generic.List<SysEntry>)(object)o.ReferencedFullTextIndexes;
                            if ((referencedIndexes == null) || (this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) this.Reader.LocalName == (object)id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                                            // Each SysEntry is read with nil and type checks on
                                            // and appended in document order.
                                            if ((object)(referencedIndexes) == null) this.Reader.Skip();
                                            else referencedIndexes.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            UnknownNode((object)null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode((object)null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the collection's end tag.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)id5_Name) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)id106_ObjectID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)id119_PrincipalID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)id127_SchemaID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)id134_Definition) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // The procedure body text is kept as decoded text, exactly as read.
                            o.Definition = Reader.ReadElementString();
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object) this.Reader.LocalName == (object)id131_UsesAnsiNulls) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else if (!paramsRead[7] && ((object) this.Reader.LocalName == (object)id135_UsesQuotedIdentifier) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[7] = true;
                        }
                        else if (!paramsRead[8] && ((object) this.Reader.LocalName == (object)id136_IsSchemaBound) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[8] = true;
                        }
                        else if (!paramsRead[9] && ((object) this.Reader.LocalName == (object)id137_ContainsFullTextIndexReference) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[9] = true;
                        }
                        else if (!paramsRead[10] && ((object) this.Reader.LocalName == (object)id140_IsRecompiled) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // IsRecompiled uses the same strict boolean rules as the other flags.
                            o.IsRecompiled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[10] = true;
                        }
                        else if (!paramsRead[11] && ((object) this.Reader.LocalName == (object)id141_NullOnNullInput) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // NullOnNullInput is parsed the same way; "false" or "0" gives false.
                            o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[11] = true;
                        }
                        else if (!paramsRead[12] && ((object) this.Reader.LocalName == (object)id142_ExecuteAsPrincipalID) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // ExecuteAsPrincipalID is the only integer among the
                            // procedure-specific children; "-1" parses to -1 because a leading
                            // sign is accepted.
                            o.ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[12] = true;
                        }
                        else if (!paramsRead[13] && ((object) this.Reader.LocalName == (object)id143_IsUserProcedure) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // IsUserProcedure fills slot 13.
                            o.IsUserProcedure = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[13] = true;
                        }
                        else if (!paramsRead[14] && ((object) this.Reader.LocalName == (object)id143_UsesNativeCompilation) && ((object) this.Reader.NamespaceURI == (object)id2_Item)) {
                            // UsesNativeCompilation fills slot 14, the last one allocated.
                            o.UsesNativeCompilation = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[14] = true;
                        }
                        else {
                            // Any child not matched above, or a repeat of one already read, is
                            // reported with this list and consumed.
                            UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :IsUserProcedure");
                        }
                    }
                }
                else {
                    // Non-element content at this level is reported against the procedure object.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :IsUserProcedure");
                }
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the closing SysStoredProcedure tag, leaving the reader on the next sibling
            // for the caller.
            ReadEndElement();
            return o;
        }
    }
}
