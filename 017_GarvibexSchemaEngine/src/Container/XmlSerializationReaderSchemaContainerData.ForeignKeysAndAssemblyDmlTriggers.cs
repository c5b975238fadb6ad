/*
 * Reads schema constraints and assembly DML triggers from XML, turning each element into a new
 * object by matching child element names and setting the matching properties. Read22_SysConstraint
 * picks a concrete constraint reader from the xsi:type attribute. Read32_SysForeignKeyConstraint
 * and Read47_SysAssemblyDMLTrigger each read scalar fields plus nested lists, passing every list
 * item to a per-item reader such as Read31, Read46 or Read133, and every enumeration string to
 * Read30 or Read45. All readers share the single XmlReader held by the base class, so each one
 * must leave it just past the element it consumed before its caller continues. Unrecognised
 * attributes, elements and text go to UnknownNode instead of stopping the read, while bad type
 * names, enum spellings and number or boolean text throw.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Builds one foreign key constraint from the current element. isNullable lets an element
        /// marked xsi:nil yield null, and checkType turns on the xsi:type check; Read22 calls this
        /// with checkType false because it has already read that attribute.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint Read32_SysForeignKeyConstraint(bool isNullable, bool checkType) {
            // Without checkType the xsi:type attribute is never looked at, so the element is read
            // as a foreign key whatever type name it carries.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // When isNullable is set and the element has xsi:nil="true", ReadNull consumes the
            // element and reports true. The null result is held back until the type check below
            // has run.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Names are compared by reference, not by text. A match therefore needs the reader to
            // return the same string instance the id field holds, as it does for names atomised in
            // the reader's name table. A missing xsi:type, or the exact foreign key type name in
            // the expected namespace, falls through the empty branch; any other name throws.
            if (((object)(xsiType) == null) || (((object)xsiType.Name == (object)this.id81_SysForeignKeyConstraint) && ((object)xsiType.Namespace == (object)this.id2_Item))) {
            }
            else
                throw this.CreateUnknownTypeException(xsiType);
            }
            // A nil element returns null without building an object, so a caller that adds the
            // result to a list adds a null entry.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint o;
            // The object starts with its constructor values; each property keeps that value unless
            // a matching child element is found below.
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // The column list is created up front. A constraint whose XML has no
            // ForeignKeyConstraintColumns element, or whose element is empty, still comes back
            // with an empty list rather than null.
            if ((o.ForeignKeyConstraintColumns == null)) {
                o.ForeignKeyConstraintColumns = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>();
            }
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> a_16 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>)(o.ForeignKeyConstraintColumns));
            // Each flag records that one scalar property has been read. A second element with the
            // same name no longer matches its branch and goes to UnknownNode, so the first value
            // wins. The two list branches test no flag, so their wrappers may repeat and their
            // items accumulate in one list.
            bool[] paramsRead = new bool[15];
            // Every attribute except namespace declarations is passed to UnknownNode; no property
            // is ever set from an attribute.
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // MoveToElement brings the reader back from the last attribute to the element itself,
            // where IsEmptyElement and ReadStartElement apply.
            this.Reader.MoveToElement();
            // A self-closing element such as <SysForeignKeyConstraint /> has no children. Skip
            // moves past it, and the object keeps its constructor values plus the empty column
            // list.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // ReadStartElement consumes the opening tag. MoveToContent then skips whitespace,
            // comments and processing instructions, so the loop starts on the first child node or
            // on the end tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            // The iteration counter and the ReaderCount snapshot go to CheckReaderCount on every
            // pass, letting the base class detect a loop that has stopped moving the reader
            // forward.
            int readerCount0 = base.ReaderCount;
            // The loop runs until the constraint's own end tag, or until input runs out (NodeType
            // None). Every branch is tested on every pass, so child elements may appear in any
            // order.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // If the wrapper carries xsi:nil, ReadNull consumes it and the existing
                        // list is left untouched.
                        if (!ReadNull()) {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // If the object's ReferencedFullTextIndexes property is null, no list
                            // is created here; the wrapper and all its SysEntry children are
                            // skipped unread. An empty wrapper is also skipped, leaving the list
                            // unchanged.
                            if (((a_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                // This inner loop walks the wrapper's children. Only SysEntry
                                // elements in the expected namespace become entries.
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Read133_SysEntry is called with isNullable and
                                                // checkType true. An item marked xsi:nil therefore
                                                // adds a null entry, and that reader checks the
                                                // item's own xsi:type.
                                                a_0_0.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // Any other element inside the wrapper goes to
                                            // UnknownNode, with ":SysEntry" given as the only
                                            // expected name.
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    // Each nested loop keeps its own counter pair, so a stall is
                                    // caught at the level where it happens.
                                    base.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's closing tag, so the outer loop resumes on
                                // the wrapper's next sibling.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((!paramsRead[1] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // ReadElementString returns the element's text and moves past its end tag.
                        // It throws if the element has child elements, and <Name/> gives an empty
                        // string rather than null.
                        o.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // XmlConvert.ToInt32 parses invariant-culture integer text. For example,
                        // <ObjectID>42</ObjectID> gives 42, while "4.2", "abc" or a value above
                        // 2147483647 throws and ends the whole read.
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id163_KeyIndexID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.KeyIndexID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((!paramsRead[6] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id158_IsDisabled))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0", ignoring
                        // surrounding whitespace. So <IsDisabled>1</IsDisabled> sets true, while
                        // "True" or "yes" throws.
                        o.IsDisabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((!paramsRead[7] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id159_IsNotForReplication))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsNotForReplication = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((!paramsRead[8] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id164_DeleteReferentialAction))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // The delete and update actions share Read30, so both accept the same four
                        // spellings and throw on any other.
                        o.DeleteReferentialAction = Read30_ForeignKeyReferentialAction(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((!paramsRead[9] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id165_UpdateReferentialAction))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.UpdateReferentialAction = Read30_ForeignKeyReferentialAction(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (((!paramsRead[10] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id149_IsSystemNamed))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsSystemNamed = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (((!paramsRead[11] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // ParentObjectID uses flag index 11 here but index 5 in Read47. Each
                        // reader numbers its own flags, so an index means nothing outside its
                        // method.
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (((!paramsRead[12] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id166_ReferencedObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ReferencedObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (((!paramsRead[13] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id150_IsTableConstraint))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsTableConstraint = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if (((object)(this.Reader.LocalName) == (object)(this.id167_ForeignKeyConstraintColumns)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // Unlike the full-text list, this list is recreated here if it is null, so
                        // column items are always kept. A wrapper marked xsi:nil still leaves the
                        // list as it was.
                        if (!ReadNull()) {
                            if ((o.ForeignKeyConstraintColumns == null)) {
                                o.ForeignKeyConstraintColumns = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>();
                            }
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> a_16_0 = o.ForeignKeyConstraintColumns;
                            // An empty <ForeignKeyConstraintColumns/> is skipped, and the list
                            // stays as it was: empty, unless an earlier wrapper already added
                            // items.
                            if ((this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations2 = 0;
                                int readerCount2 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only SysForeignKeyConstraintColumn children become
                                        // columns; any other node inside the wrapper goes to
                                        // UnknownNode with that single expected name.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id168_SysForeignKeyConstraintColumn)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_16_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Read31 is called with isNullable and checkType
                                                // true, so a nil item adds a null column. Columns
                                                // are added in document order; two column elements
                                                // give a two-entry list in the order written.
                                                a_16_0.Add(Read31_SysForeignKeyConstraintColumn(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysForeignKeyConstraintColumn");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysForeignKeyConstraintColumn");
                                    }
                                    this.Reader.MoveToContent();
                                    base.CheckReaderCount(ref whileIterations2, ref readerCount2);
                                }
                                // Consumes the wrapper's closing tag before the outer loop
                                // continues.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Reached for any element that matches no branch, including a second copy
                        // of a scalar already flagged in paramsRead. The string lists the names
                        // the reader expected.
                        UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :KeyIndexID, :IsDisabled, :IsNotForReplication, :DeleteReferentialAction, :UpdateReferentialAction, :IsSystemNamed, :ParentObjectID, :ReferencedObjectID, :IsTableConstraint, :ForeignKeyConstraintColumns");
                    }
                }
                else {
                    // Text or CDATA placed directly inside the constraint lands here, because
                    // MoveToContent has already skipped whitespace, comments and processing
                    // instructions.
                    UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :KeyIndexID, :IsDisabled, :IsNotForReplication, :DeleteReferentialAction, :UpdateReferentialAction, :IsSystemNamed, :ParentObjectID, :ReferencedObjectID, :IsTableConstraint, :ForeignKeyConstraintColumns");
                }
                this.Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the constraint's closing tag, leaving the reader on the next sibling for
            // the caller.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one column mapping of a foreign key: three integer column IDs, each from a child
        /// element in any order. It handles nil, the type check and stray attributes the same way
        /// Read32 does.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn Read31_SysForeignKeyConstraintColumn(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // Only the exact column type name, or no xsi:type at all, is accepted; any other name
            // throws.
            if (((object)(xsiType) == null) || (((object)xsiType.Name == (object)this.id168_SysForeignKeyConstraintColumn) && ((object)xsiType.Namespace == (object)this.id2_Item))) {
            }
            else
                throw this.CreateUnknownTypeException(xsiType);
            }
            // A nil column returns null, and Read32 adds that null to the constraint's column
            // list.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn();
            // There is one flag per ID, so a repeated ID element goes to UnknownNode and the first
            // value is kept.
            bool[] paramsRead = new bool[3];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty column element gives a column with constructor values for all three IDs.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations3 = 0;
            int readerCount3 = base.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((!paramsRead[0] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id169_ConstraintColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // For example, <ConstraintColumnID>1</ConstraintColumnID> sets 1;
                        // non-integer text throws a format error from XmlConvert.
                        o.ConstraintColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if (((!paramsRead[1] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id160_ParentColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ParentColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id170_ReferencedColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ReferencedColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else {
                        // Unexpected elements are reported with the three accepted names, and the
                        // loop goes on with the next child.
                        UnknownNode(((object)(o)), @":ConstraintColumnID, :ParentColumnID, :ReferencedColumnID");
                    }
                }
                else {
                    UnknownNode(((object)(o)), @":ConstraintColumnID, :ParentColumnID, :ReferencedColumnID");
                }
                this.Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations3, ref readerCount3);
            }
            // Consumes the column's closing tag, so the list loop in Read32 continues with the
            // next item.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Maps the text of a referential action element to the enum by exact, case-sensitive
        /// match. "Cascade" gives Cascade, while "cascade" or "CASCADE" reaches the default branch.
        /// </summary>
        private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction Read30_ForeignKeyReferentialAction(string s) {
            switch (s) {
                case @"NoAction": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.NoAction;
                case @"Cascade": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.Cascade;
                case @"SetNull": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.SetNull;
                case @"SetDefault": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.SetDefault;
                // CreateUnknownConstantException names both the offending text and the enum type,
                // and throwing it stops the surrounding read.
                default: throw base.CreateUnknownConstantException(s, typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction));
            }
        }
        
        /// <summary>
        /// Reads an element declared as SysConstraint, whose concrete kind comes only from
        /// xsi:type. Each known subtype name passes the element to that subtype's reader with
        /// checkType false, since the attribute has already been read, and passes isNullable
        /// through unchanged.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.SysConstraint Read22_SysConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // A missing xsi:type, or the base name itself, falls through. Such an element can only
            // come back as null when it is nil; otherwise the abstract type exception at the end
            // is thrown.
            if (((object)(xsiType) == null) || (((object)xsiType.Name == (object)this.id80_SysConstraint) && ((object)xsiType.Namespace == (object)this.id2_Item))) {
            }
            else if (((object)xsiType.Name == (object)this.id81_SysForeignKeyConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                // For example, xsi:type naming SysForeignKeyConstraint in the expected namespace
                // goes to Read32, which reads the whole element and returns the object straight to
                // the caller.
                return Read32_SysForeignKeyConstraint(isNullable, false);
            }
            else if (((object)xsiType.Name == (object)this.id82_SysUniqueConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                return Read28_SysUniqueConstraint(isNullable, false);
            }
            else if (((object)xsiType.Name == (object)this.id83_SysDefinableConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                return Read25_SysDefinableConstraint(isNullable, false);
            }
            else if (((object)xsiType.Name == (object)this.id84_SysDefaultConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                return Read29_SysDefaultConstraint(isNullable, false);
            }
            else if (((object)xsiType.Name == (object)this.id85_SysCheckConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                return Read26_SysCheckConstraint(isNullable, false);
            }
            else if (((object)xsiType.Name == (object)this.id86_SysPrimaryKeyConstraint) 
                        && ((object)xsiType.Namespace == (object)this.id2_Item)) {
                // The six recognised subtype names are checked in order. A name outside them, or a
                // known name in another namespace, reaches the unknown type exception.
                return Read24_SysPrimaryKeyConstraint(isNullable, false);
            }
            else
                throw this.CreateUnknownTypeException(xsiType);
            }
            // Reached only when no subtype reader took the element, so a nil element yields null
            // here.
            if (isNull) return null;
            // Reached when the element is not nil and either checkType is false or xsi:type is
            // absent or the base name; a SysConstraint is never built directly.
            throw this.CreateAbstractTypeException(@"SysConstraint", @"");
        }
        
        /// <summary>
        /// Builds an assembly DML trigger. It has the same structure as Read32: scalar fields
        /// guarded by flags, the same handling of ReferencedFullTextIndexes, and a nested event
        /// list read item by item through Read46.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger Read47_SysAssemblyDMLTrigger(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null) || (((object)xsiType.Name == (object)this.id79_SysAssemblyDMLTrigger) && ((object)xsiType.Namespace == (object)this.id2_Item))) {
            }
            else
                throw this.CreateUnknownTypeException(xsiType);
            }
            // A nil trigger returns null before any object or list is created.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // The event list is created up front, so a trigger with no AssemblyDMLTriggerEvents
            // element comes back with an empty list, not null.
            if ((o.AssemblyDMLTriggerEvents == null)) {
                o.AssemblyDMLTriggerEvents = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>();
            }
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> a_18 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>)(o.AssemblyDMLTriggerEvents));
            // The scalar branches use flag indexes 1 to 13, one per property, and the first
            // occurrence of each element wins.
            bool[] paramsRead = new bool[15];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    // As in Read32, no trigger property is read from an attribute.
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty trigger element gives an object with constructor values and an empty event
            // list.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations4 = 0;
            int readerCount4 = base.ReaderCount;
            // Child elements may appear in any order. The loop ends at the trigger's end tag or
            // when input runs out.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // As in Read32, a null ReferencedFullTextIndexes property means the
                            // wrapper and its entries are skipped unread.
                            if (((a_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations5 = 0;
                                int readerCount5 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries are read by the same Read133_SysEntry used
                                                // for foreign keys, with nil items added as null.
                                                a_0_0.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    base.CheckReaderCount(ref whileIterations5, ref readerCount5);
                                }
                                // Closes the full-text wrapper so the trigger loop resumes on the
                                // next sibling.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((!paramsRead[1] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // ParentObjectID takes flag 5 here, and the rest of the flags shift to
                        // match this reader's own order.
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((!paramsRead[6] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id158_IsDisabled))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsDisabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((!paramsRead[7] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id159_IsNotForReplication))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsNotForReplication = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((!paramsRead[8] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id171_IsInsteadOfTrigger))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // IsInsteadOfTrigger takes the same boolean forms as the other flags:
                        // "true", "false", "1" or "0".
                        o.IsInsteadOfTrigger = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((!paramsRead[9] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id172_AssemblyID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // AssemblyID is parsed as an integer, e.g. "65536" gives 65536; text that
                        // is not an integer throws.
                        o.AssemblyID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (((!paramsRead[10] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id173_AssemblyClass))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // AssemblyClass and AssemblyMethod are stored as written, with no check
                        // against AssemblyID or each other.
                        o.AssemblyClass = Reader.ReadElementString();
                        paramsRead[10] = true;
                    }
                    else if (((!paramsRead[11] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id174_AssemblyMethod))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.AssemblyMethod = Reader.ReadElementString();
                        paramsRead[11] = true;
                    }
                    else if (((!paramsRead[12] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id141_NullOnNullInput))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // NullOnNullInput is parsed with XmlConvert.ToBoolean like the other
                        // flags, so "1" gives true.
                        o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (((!paramsRead[13] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id142_ExecuteAsPrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // ExecuteAsPrincipalID is parsed as a plain integer, with the same range
                        // limits as the other IDs.
                        o.ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if (((object)(this.Reader.LocalName) == (object)(this.id175_AssemblyDMLTriggerEvents)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            // This list is recreated if it is null, so event items are never
                            // dropped. A nil wrapper leaves the list unchanged.
                            if ((o.AssemblyDMLTriggerEvents == null)) {
                                o.AssemblyDMLTriggerEvents = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>();
                            }
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> a_18_0 = o.AssemblyDMLTriggerEvents;
                            // An empty events wrapper is skipped, and the list keeps whatever it
                            // held before.
                            if ((this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations6 = 0;
                                int readerCount6 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only SysAssemblyDMLTriggerEvent children become events;
                                        // any other node inside the wrapper goes to UnknownNode.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id176_SysAssemblyDMLTriggerEvent)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_18_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each event goes through Read46 with isNullable
                                                // true, so a nil event adds null. Events keep
                                                // document order; for example, Insert then Delete
                                                // gives a two-entry list in that order.
                                                a_18_0.Add(Read46_SysAssemblyDMLTriggerEvent(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysAssemblyDMLTriggerEvent");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysAssemblyDMLTriggerEvent");
                                    }
                                    this.Reader.MoveToContent();
                                    base.CheckReaderCount(ref whileIterations6, ref readerCount6);
                                }
                                // Consumes the events wrapper's closing tag.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Any element that matches no branch, including a repeated scalar, is
                        // reported with the full list of accepted trigger element names.
                        UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID, :AssemblyDMLTriggerEvents");
                    }
                }
                else {
                    UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID, :AssemblyDMLTriggerEvents");
                }
                this.Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations4, ref readerCount4);
            }
            // Consumes the trigger's closing tag and hands the reader back to the caller on the
            // next sibling.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one trigger event: the DML operation from EventType through Read45, plus the
        /// IsFirst and IsLast flags, with children in any order.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent Read46_SysAssemblyDMLTriggerEvent(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null) || (((object)xsiType.Name == (object)this.id176_SysAssemblyDMLTriggerEvent) && ((object)xsiType.Namespace == (object)this.id2_Item))) {
            }
            else
                throw this.CreateUnknownTypeException(xsiType);
            }
            // A nil event returns null, which Read47 adds to the event list as is.
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent o;
            o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent();
            // Three flags, one each for EventType, IsFirst and IsLast; a repeated element goes to
            // UnknownNode.
            bool[] paramsRead = new bool[3];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                // An empty event element gives an event with constructor values for all three
                // properties.
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations7 = 0;
            int readerCount7 = base.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((!paramsRead[0] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id177_EventType))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // The EventType text must be exactly Insert, Update or Delete; any other
                        // spelling throws from Read45 and ends the read.
                        o.EventType = Read45_DMLTriggerEvent(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if (((!paramsRead[1] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id178_IsFirst))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // IsFirst and IsLast are read independently of each other and of
                        // EventType.
                        o.IsFirst = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2] 
                                && ((object)(this.Reader.LocalName) == (object)(this.id179_IsLast))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsLast = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else {
                        // Elements other than the three expected names are reported and passed
                        // over.
                        UnknownNode(((object)(o)), @":EventType, :IsFirst, :IsLast");
                    }
                }
                else {
                    UnknownNode(((object)(o)), @":EventType, :IsFirst, :IsLast");
                }
                this.Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations7, ref readerCount7);
            }
            // Consumes the event's closing tag so the list loop in Read47 moves on to the next
            // event.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Maps EventType text by exact, case-sensitive match: "Update" gives Update, while
        /// "update" or "Merge" falls to the default branch.
        /// </summary>
        private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent Read45_DMLTriggerEvent(string s) {
            switch (s) {
                case @"Insert": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Insert;
                case @"Update": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Update;
                case @"Delete": return global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Delete;
                // The exception carries the rejected text and the enum type, and throwing it stops
                // the whole read.
                default: throw base.CreateUnknownConstantException(s, typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent));
            }
        }
    }
}
