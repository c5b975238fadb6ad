/*
 * Turns XML elements into schema-element objects: an XML schema collection, a column and a
 * parameter, plus two helpers that map element text to enum values. Each object reader follows the
 * same path. It validates any xsi:type and xsi:nil on the current element, builds the object with
 * its constructor defaults, and reports stray attributes. It then walks the child elements in any
 * order and fills the matching properties. All three fill the shared ReferencedFullTextIndexes
 * list by calling Read133_SysEntry for each nested entry, and the column and parameter readers
 * hand encryption-type text to Read129_EncryptionType.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml;
    using System.Xml.Serialization;
    using System.Diagnostics.CodeAnalysis;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {

        /// <summary>
        /// Reads one schema-collection element and returns a populated object, or null when
        /// isNullable is set and the element carries xsi:nil. When checkType is set, an xsi:type
        /// other than SysXMLSchemaCollection in the expected namespace throws. A missing xsi:type
        /// is accepted. On return the reader sits just past this element's end tag, or past the
        /// element itself when it is empty or nil.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection Read109_SysXMLSchemaCollection(bool isNullable, bool checkType) {
            // The type is read before ReadNull so that both checks look at the attributes of the
            // same current element. GetXsiType is skipped entirely when checkType is false.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
            // Names are compared by reference, so a match needs the reader's string and the id
            // field to be the same atomized instance from the reader's name table. An equal string
            // held in a different instance does not match.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id32_SysXMLSchemaCollection) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            // The null return comes after the type check, so a nil element whose xsi:type does not
            // match still throws instead of yielding null.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
            // One flag per expected child. Slot 0 belongs to ReferencedFullTextIndexes and is
            // never set, so that list may appear many times. Slots 1 to 5 make each scalar element
            // count only once: a second <Name> falls through to UnknownNode and does not overwrite
            // the first value.
            bool[] paramsRead = new bool[6];
            // Attributes other than namespace declarations are not part of this shape. Each one is
            // passed to UnknownNode with the new object, and xmlns attributes are ignored.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            // Returns from the attribute walk to the element node, so that IsEmptyElement and
            // ReadStartElement below act on the element itself.
            Reader.MoveToElement();
            // A self-closing element such as <SysXMLSchemaCollection /> yields an object that
            // holds only its constructor defaults, with nothing read into it.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            // Children are matched by name rather than by position, so they may come in any order.
            // The loop stops at the parent's end tag or when the input runs out.
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // No paramsRead guard here: each occurrence of ReferencedFullTextIndexes
                    // appends to the same list rather than replacing it.
                    if (((object) Reader.LocalName == (object)this.id105_ReferencedFullTextIndexes) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // If the list element carries xsi:nil, ReadNull consumes it and the list
                        // keeps whatever the constructor put in it.
                        if (!ReadNull()) {
                            // Entries are added to the list instance the object already exposes;
                            // no new list is assigned. If the property returns null, the whole
                            // list element is skipped and its entries are lost without error.
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
                            if ((a_0_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Only SysEntry children in the expected namespace become
                                        // entries. Read133_SysEntry is called with nullable and
                                        // type checking on, so its rules decide what a nil or
                                        // retyped entry produces.
                                        if (((object) Reader.LocalName == (object)this.id4_SysEntry) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                                            if ((a_0_0==null)) {
                                                Reader.Skip();
                                            }
                                            else
                                                a_0_0.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            // A foreign child inside the list is reported with a
                                            // null object, because it belongs to the list and not
                                            // to the schema collection.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    // Guards the inner loop: the base class compares the reader's
                                    // progress across iterations, so a step that fails to advance
                                    // the reader cannot spin forever.
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the list's closing tag, so that the outer loop resumes
                                // at the next sibling of the list.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object) Reader.LocalName == (object)this.id384_XmlCollectionID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // XmlConvert.ToInt32 accepts only XML Schema integer text. Text such as
                        // "12.5" or "abc" throws FormatException, and a value beyond the Int32
                        // range throws OverflowException, which ends the whole read.
                        o.@XmlCollectionID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) Reader.LocalName == (object)this.id127_SchemaID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@SchemaID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object) Reader.LocalName == (object)this.id119_PrincipalID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object) Reader.LocalName == (object)this.id5_Name) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // ReadElementString returns the element's text. For an empty <Name/> this
                        // sets an empty string rather than leaving Name at its default.
                        o.@Name = Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object) Reader.LocalName == (object)this.id134_Definition) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Definition = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else {
                        // Anything not matched above, including a repeat of an element already
                        // read, is handed to UnknownNode with the expected element names as a
                        // hint.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :XmlCollectionID, :SchemaID, :PrincipalID, :Name, :Definition");
                    }
                }
                else {
                    // Non-element content left after MoveToContent, such as stray text between
                    // children, is also reported as unknown.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :XmlCollectionID, :SchemaID, :PrincipalID, :Name, :Definition");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes this element's closing tag, leaving the caller's reader on the following
            // node.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one column element the same way Read109_SysXMLSchemaCollection reads a schema
        /// collection, with the same null, xsi:type, empty-element and attribute rules. It covers
        /// far more scalar children, including identity, encryption, temporal and masking settings.
        /// It delegates the identity seed and increment to Read1_Object and the two enum-valued
        /// children to Read129_EncryptionType and Read130_GeneratedAlwaysType.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn Read110_SysColumn(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
            // xsiType must be absent or name SysColumn in the expected namespace. For example,
            // xsi:type="SysParameter" on a column element throws through
            // CreateUnknownTypeException.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id31_SysColumn) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
            // 33 slots: slot 0 is the repeatable full-text index list and slots 1 to 32 are the
            // scalar children, each read at most once.
            bool[] paramsRead = new bool[33];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            Reader.MoveToElement();
            // An empty column element returns a SysColumn with constructor defaults, including an
            // untouched ReferencedFullTextIndexes list.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Same list handling as the schema-collection reader: entries from repeated
                    // list elements accumulate in the list the object already holds.
                    if (((object) Reader.LocalName == (object)this.id105_ReferencedFullTextIndexes) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        if (!ReadNull()) {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
                            if ((a_0_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) Reader.LocalName == (object)this.id4_SysEntry) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                                            if ((a_0_0==null)) {
                                                Reader.Skip();
                                            }
                                            else
                                                a_0_0.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object) Reader.LocalName == (object)this.id106_ObjectID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) Reader.LocalName == (object)this.id5_Name) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object) Reader.LocalName == (object)this.id116_ColumnID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object) Reader.LocalName == (object)this.id199_UserTypeID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@UserTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object) Reader.LocalName == (object)this.id342_MaxLength) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // MaxLength is parsed as a 16-bit value, so it must lie in -32768..32767.
                        // Text such as "40000" throws OverflowException.
                        o.@MaxLength = System.Xml.XmlConvert.ToInt16(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && ((object) Reader.LocalName == (object)this.id343_Precision) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Precision and Scale are parsed as bytes in 0..255. Text like "300" or
                        // "-1" throws.
                        o.@Precision = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (!paramsRead[7] && ((object) Reader.LocalName == (object)this.id344_Scale) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Scale = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[8] && ((object) Reader.LocalName == (object)this.id345_CollationName) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@CollationName = Reader.ReadElementString();
                        paramsRead[8] = true;
                    }
                    else if (!paramsRead[9] && ((object) Reader.LocalName == (object)this.id346_IsNullable) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0", ignoring
                        // surrounding whitespace. Any other text, such as "True", throws
                        // FormatException.
                        o.@IsNullable = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (!paramsRead[10] && ((object) Reader.LocalName == (object)this.id389_IsRowguidcol) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsRowguidcol = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (!paramsRead[11] && ((object) Reader.LocalName == (object)this.id390_IsIdentity) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsIdentity = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (!paramsRead[12] && ((object) Reader.LocalName == (object)this.id391_IdentitySeed) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The identity seed and increment are typed as object and read through
                        // Read1_Object with nullable off and type checking on. The element's own
                        // markup therefore decides the runtime type that is stored.
                        o.@IdentitySeed = Read1_Object(false, true);
                        paramsRead[12] = true;
                    }
                    else if (!paramsRead[13] && ((object) Reader.LocalName == (object)this.id392_IdentityIncrement) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IdentityIncrement = Read1_Object(false, true);
                        paramsRead[13] = true;
                    }
                    else if (!paramsRead[14] && ((object) Reader.LocalName == (object)this.id393_IsComputed) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsComputed = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else if (!paramsRead[15] && ((object) Reader.LocalName == (object)this.id394_IsFilestream) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsFilestream = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[15] = true;
                    }
                    else if (!paramsRead[16] && ((object) Reader.LocalName == (object)this.id395_IsXmlDocument) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsXmlDocument = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[16] = true;
                    }
                    else if (!paramsRead[17] && ((object) Reader.LocalName == (object)this.id384_XmlCollectionID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@XmlCollectionID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[17] = true;
                    }
                    else if (!paramsRead[18] && ((object) Reader.LocalName == (object)this.id314_DefaultObjectID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@DefaultObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[18] = true;
                    }
                    else if (!paramsRead[19] && ((object) Reader.LocalName == (object)this.id313_RuleObjectID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@RuleObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[19] = true;
                    }
                    else if (!paramsRead[20] && ((object) Reader.LocalName == (object)this.id396_IsPersisted) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsPersisted = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[20] = true;
                    }
                    else if (!paramsRead[21] && ((object) Reader.LocalName == (object)this.id397_IsSparse) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsSparse = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[21] = true;
                    }
                    else if (!paramsRead[22] && ((object) Reader.LocalName == (object)this.id398_IsColumnSet) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsColumnSet = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[22] = true;
                    }
                    else if (!paramsRead[23] && ((object) Reader.LocalName == (object)this.id399_IsIDNotForReplication) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsIDNotForReplication = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[23] = true;
                    }
                    else if (!paramsRead[24] && ((object) Reader.LocalName == (object)this.id134_Definition) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Definition = Reader.ReadElementString();
                        paramsRead[24] = true;
                    }
                    else if (!paramsRead[25] && ((object) Reader.LocalName == (object)this.id488_Item) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Element names are matched only through the id fields, so this property
                        // is filled from whatever element name that field holds.
                        o.@ColumnEncryptionKeyDatabaseName = Reader.ReadElementString();
                        paramsRead[25] = true;
                    }
                    else if (!paramsRead[26] && ((object) Reader.LocalName == (object)this.id489_ColumnEncryptionKeyId) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ColumnEncryptionKeyId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[26] = true;
                    }
                    else if (!paramsRead[27] && ((object) Reader.LocalName == (object)this.id490_EncryptionAlgorithmName) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@EncryptionAlgorithmName = Reader.ReadElementString();
                        paramsRead[27] = true;
                    }
                    else if (!paramsRead[28] && ((object) Reader.LocalName == (object)this.id213_EncryptionType) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The element text must exactly match one of Read129_EncryptionType's
                        // cases. Anything else throws there, with the text and the enum type in
                        // the message.
                        o.@EncryptionType = Read129_EncryptionType(Reader.ReadElementString());
                        paramsRead[28] = true;
                    }
                    else if (!paramsRead[29] && ((object) Reader.LocalName == (object)this.id214_GeneratedAlwaysType) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Temporal setting: the text goes through Read130_GeneratedAlwaysType and
                        // must match one of its case-sensitive names.
                        o.@GeneratedAlwaysType = Read130_GeneratedAlwaysType(Reader.ReadElementString());
                        paramsRead[29] = true;
                    }
                    else if (!paramsRead[30] && ((object) Reader.LocalName == (object)this.id491_IsHidden) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsHidden = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[30] = true;
                    }
                    else if (!paramsRead[31] && ((object) Reader.LocalName == (object)this.id492_IsMasked) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsMasked = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[31] = true;
                    }
                    else if (!paramsRead[32] && ((object) Reader.LocalName == (object)this.id493_MaskingFunction) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@MaskingFunction = Reader.ReadElementString();
                        paramsRead[32] = true;
                    }
                    else {
                        // Unmatched children, and second occurrences of children already read, go
                        // to UnknownNode together with the expected-name hint.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :ObjectID, :Name, :ColumnID, :UserTypeID, :MaxLength, :Precision, :Scale, :CollationName, :IsNullable, :IsRowguidcol, :IsIdentity, :IdentitySeed, :IdentityIncrement, :IsComputed, :IsFilestream, :IsXmlDocument, :XmlCollectionID, :DefaultObjectID, :RuleObjectID, :IsPersisted, :IsSparse, :IsColumnSet, :IsIDNotForReplication, :Definition");
                    }
                }
                else {
                    // Non-element nodes directly under the column are reported the same way.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :ObjectID, :Name, :ColumnID, :UserTypeID, :MaxLength, :Precision, :Scale, :CollationName, :IsNullable, :IsRowguidcol, :IsIdentity, :IdentitySeed, :IdentityIncrement, :IsComputed, :IsFilestream, :IsXmlDocument, :XmlCollectionID, :DefaultObjectID, :RuleObjectID, :IsPersisted, :IsSparse, :IsColumnSet, :IsIDNotForReplication, :Definition");
                }
                Reader.MoveToContent();
                // Guards the outer loop against iterations that leave the reader where it was.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the column's closing tag before the object is returned.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Maps element text to GeneratedAlwaysType by exact, case-sensitive comparison.
        /// "AsRowStart" maps to AsRowStart, but "asrowstart", an empty string or padded text such
        /// as " None" reach the default case and throw CreateUnknownConstantException.
        /// </summary>
        private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType Read130_GeneratedAlwaysType(string s) {
            switch (s) {
                case @"None": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.None;
                case @"AsRowStart": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.AsRowStart;
                case @"AsRowEnd": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.AsRowEnd;
                default: throw CreateUnknownConstantException(s, typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType));
            }
        }
        
        /// <summary>
        /// Maps element text to EncryptionType by exact, case-sensitive match on "None",
        /// "Deterministic" or "Randomized". Any other text, an empty string included, throws an
        /// exception that names the text and the enum type.
        /// </summary>
        private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType Read129_EncryptionType(string s) {
            switch (s) {
                case @"None": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.None;
                case @"Deterministic": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.Deterministic;
                case @"Randomized": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.Randomized;
                default: throw CreateUnknownConstantException(s, typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType));
            }
        }
        
        /// <summary>
        /// Reads one parameter element with the same null, xsi:type, empty-element, attribute and
        /// child-matching rules as the column reader. It fills parameter-specific settings such as
        /// output, cursor, default-value and read-only flags, plus XML typing and encryption
        /// details. It reads the default value through Read1_Object and the encryption type through
        /// Read129_EncryptionType.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter Read111_SysParameter(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
            // Accepts a missing xsi:type or SysParameter in the expected namespace. Any other
            // qualified name throws before the object is built.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)this.id30_SysParameter) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)xsiType));
            }
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
            // 19 slots: slot 0 is the repeatable list and slots 1 to 18 guard the scalar children
            // against being read twice.
            bool[] paramsRead = new bool[19];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            Reader.MoveToElement();
            // A self-closing parameter element returns an object with constructor defaults only.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Full-text index entries accumulate into the parameter's existing list,
                    // exactly as in the other two readers.
                    if (((object) Reader.LocalName == (object)this.id105_ReferencedFullTextIndexes) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        if (!ReadNull()) {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes;
                            if ((a_0_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object) Reader.LocalName == (object)this.id4_SysEntry) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                                            if ((a_0_0==null)) {
                                                Reader.Skip();
                                            }
                                            else
                                                a_0_0.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            // Non-SysEntry children inside the list are reported
                                            // with a null object rather than the parameter.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    // Progress guard for the nested list loop.
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Closes the list element so that matching resumes at the
                                // parameter's next child.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object) Reader.LocalName == (object)this.id5_Name) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) Reader.LocalName == (object)this.id106_ObjectID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object) Reader.LocalName == (object)this.id400_ParameterID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ParameterID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object) Reader.LocalName == (object)this.id199_UserTypeID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@UserTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object) Reader.LocalName == (object)this.id342_MaxLength) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The same 16-bit limit as for columns applies here: MaxLength text
                        // outside -32768..32767 throws OverflowException.
                        o.@MaxLength = System.Xml.XmlConvert.ToInt16(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && ((object) Reader.LocalName == (object)this.id343_Precision) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Precision and Scale must fit in a byte (0..255), or the read fails.
                        o.@Precision = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (!paramsRead[7] && ((object) Reader.LocalName == (object)this.id344_Scale) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@Scale = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[8] && ((object) Reader.LocalName == (object)this.id401_IsOutput) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsOutput = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (!paramsRead[9] && ((object) Reader.LocalName == (object)this.id402_IsCursorRef) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsCursorRef = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (!paramsRead[10] && ((object) Reader.LocalName == (object)this.id403_HasDefaultValue) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // HasDefaultValue and DefaultValue are read independently. Either may
                        // appear without the other, and nothing here checks that they agree.
                        o.@HasDefaultValue = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (!paramsRead[11] && ((object) Reader.LocalName == (object)this.id404_DefaultValue) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The default value is typed as object and comes from Read1_Object with
                        // nullable off and type checking on.
                        o.@DefaultValue = Read1_Object(false, true);
                        paramsRead[11] = true;
                    }
                    else if (!paramsRead[12] && ((object) Reader.LocalName == (object)this.id405_IsReadonly) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsReadonly = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (!paramsRead[13] && ((object) Reader.LocalName == (object)this.id395_IsXmlDocument) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@IsXmlDocument = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if (!paramsRead[14] && ((object) Reader.LocalName == (object)this.id384_XmlCollectionID) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@XmlCollectionID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else if (!paramsRead[15] && ((object) Reader.LocalName == (object)this.id488_Item) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ColumnEncryptionKeyDatabaseName = Reader.ReadElementString();
                        paramsRead[15] = true;
                    }
                    else if (!paramsRead[16] && ((object) Reader.LocalName == (object)this.id489_ColumnEncryptionKeyId) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@ColumnEncryptionKeyId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[16] = true;
                    }
                    else if (!paramsRead[17] && ((object) Reader.LocalName == (object)this.id490_EncryptionAlgorithmName) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.@EncryptionAlgorithmName = Reader.ReadElementString();
                        paramsRead[17] = true;
                    }
                    else if (!paramsRead[18] && ((object) Reader.LocalName == (object)this.id213_EncryptionType) && ((object) Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The encryption type text must exactly match one of
                        // Read129_EncryptionType's three cases, or the read throws.
                        o.@EncryptionType = Read129_EncryptionType(Reader.ReadElementString());
                        paramsRead[18] = true;
                    }
                    else {
                        // A repeated child or an unexpected one is passed to UnknownNode with the
                        // expected-name hint.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                    }
                }
                else {
                    // Non-element nodes under the parameter are reported as unknown as well.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                }
                Reader.MoveToContent();
                // Outer-loop progress guard.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the parameter's end tag so that the caller continues after this element.
            ReadEndElement();
            return o;
        }
    }
}
