/*
 * Reads the XML for table constraints and turns it into the schema model's constraint objects:
 * primary-key constraint columns, check constraints, default constraints, unique constraints and
 * unique-constraint columns. It also has a dispatcher for the abstract definable-constraint base,
 * which picks the default or check reader from the element's xsi:type. Each concrete reader first
 * checks xsi:type and xsi:nil. It then creates the object and walks the child elements, matching
 * each one by local name and namespace and converting its text with XmlConvert. All of them share
 * the base class's XmlReader, so each call starts on the element's start tag and leaves the reader
 * just past its end tag. The next reader's call can then begin from there.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using global::System.Xml.Serialization;

    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {

        /// <summary>
        /// Builds one primary-key constraint column from the current element. The result is null
        /// only when isNullable is true and the element carries xsi:nil. Otherwise it is a new
        /// object whose six scalar fields hold whatever child elements were present, with type
        /// defaults for the rest.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn Read23_SysPrimaryKeyConstraintColumn(bool isNullable, bool checkType) {
            // The xsi:type name is read only when checkType is true. Callers that have already
            // dispatched on the type pass false, so the element is not checked a second time.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // ReadNull looks for xsi:nil="true" and, when it finds it, consumes the element. The
            // type check below still runs before the null return, so a nil element with a foreign
            // xsi:type throws rather than yielding null.
            if (isNullable) isNull = this.ReadNull();
            // Both comparisons use (object) casts, so they compare string references, not
            // contents. A name only matches when the reader returns the very instance held in the
            // id field. An xsi:type that differs in name or namespace makes the method throw
            // before any object is built.
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id152_SysPrimaryKeyConstraintColumn)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) return null;
            // The object is created only after the type and nil checks pass. An empty element
            // therefore still yields a real instance, with IndexColumnID, ColumnID and the other
            // fields at their default values.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn();
            // There is one flag per child element, in the order the branches test them. Once an
            // element has been taken, its flag sends any repeat of it to UnknownNode. For example,
            // with two <ColumnID> children of 5 and 9, ColumnID stays 5.
            bool[] paramsRead = new bool[6];
            // This element type defines no attributes of its own, so every attribute except
            // namespace declarations is passed to the unknown-node handling together with the
            // object being filled.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // Attribute scanning leaves the reader on the last attribute. Moving back to the
            // element is needed so that IsEmptyElement and ReadStartElement act on the element
            // itself.
            this.Reader.MoveToElement();
            // A self-closing element has no start/end pair. Skip consumes it, and the object
            // returns with all default values, so ReadStartElement and ReadEndElement must not run
            // on this path.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // This consumes the start tag. MoveToContent then skips whitespace, comments and
            // processing instructions, so the loop sees the first real child or the end tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // The iteration counter and the reader's node count are handed to CheckReaderCount on
            // each pass. This lets the base class detect a loop that keeps spinning without the
            // reader moving forward.
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            // The loop stops on this element's end tag or when input runs out. Children may come
            // in any order, because each pass tests every branch.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((!paramsRead[0]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id153_IndexColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ReadElementString reads the text of a simple element and moves past its
                        // end tag. XmlConvert.ToInt32 parses it as an XML Schema int, so "12"
                        // gives 12, while "abc" or a value beyond the Int32 range throws.
                        o.IndexColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if (((!paramsRead[1]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id116_ColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id154_KeyOrdinal))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ToByte limits the value to 0 through 255. For example,
                        // <KeyOrdinal>3</KeyOrdinal> gives 3, while 256 or -1 throws instead of
                        // wrapping.
                        o.KeyOrdinal = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id155_IsDescendingKey))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ToBoolean follows XML Schema boolean spelling: "true" and "1" give true,
                        // "false" and "0" give false. Other text, such as "True" or "yes", throws.
                        o.IsDescendingKey = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id156_IsIncludedColumn))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsIncludedColumn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id157_PartitionOrdinal))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // PartitionOrdinal has the same 0–255 byte range as KeyOrdinal.
                        // Out-of-range text throws from XmlConvert.
                        o.PartitionOrdinal = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else {
                        // This is reached by an element with an unexpected name or namespace, or
                        // by a repeat of a field already read. The string lists the expected names
                        // so the unknown-node handling can report them. That handling also moves
                        // the reader past the node.
                        this.UnknownNode(((object)(o)), ":IndexColumnID, :ColumnID, :KeyOrdinal, :IsDescendingKey, :IsIncludedColumn, :PartitionOrdinal");
                    }
                }
                else {
                    // Non-element content that MoveToContent does not skip, such as text between
                    // child elements, also goes to the unknown-node handling so the loop can
                    // advance.
                    this.UnknownNode(((object)(o)), ":IndexColumnID, :ColumnID, :KeyOrdinal, :IsDescendingKey, :IsIncludedColumn, :PartitionOrdinal");
                }
                // After each child has been handled, this skips any whitespace or comments. The
                // while condition then tests a real node rather than insignificant content.
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes this element's end tag and leaves the reader where the caller's own
            // loop expects the next sibling.
            this.ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a check constraint from the current element. It follows the same nil, type and
        /// empty-element steps as the column reader. In addition, it fills the
        /// ReferencedFullTextIndexes list from a nested wrapper element and sets twelve scalar
        /// fields.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint Read26_SysCheckConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id85_SysCheckConstraint)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_4_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // There are thirteen slots here. Slots 1 to 12 guard the scalar children against
            // repeats, while the full-text wrapper branch is not guarded by any slot.
            bool[] paramsRead = new bool[13];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // This branch has no paramsRead test. If the wrapper element appears twice,
                    // both are read, and the entries from the second are appended to the same list
                    // after the first.
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // A wrapper marked xsi:nil is consumed by ReadNull and leaves the list
                        // untouched, rather than clearing it or setting it to null.
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // The list is not created here. If the property is null, the whole
                            // wrapper is skipped and its entries are dropped. An empty wrapper is
                            // also skipped, since it has no start/end pair to read.
                            if (((a_1_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                // This opens a nested loop over the wrapper's children. It has its
                                // own counters so that CheckReaderCount tracks progress separately
                                // from the outer loop.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Inside the wrapper, only SysEntry elements in the
                                        // expected namespace are read. Any other child goes to
                                        // UnknownNode with a null target, because it belongs to
                                        // the list rather than to the constraint object.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Read133_SysEntry is called with both nullable and
                                                // type checking on, so each entry is checked against
                                                // its own xsi:type and xsi:nil. Whatever it returns,
                                                // including null, is appended to the list in
                                                // document order.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // This closes the wrapper element. The outer loop then resumes on
                                // the constraint's next child.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((!paramsRead[1]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // Name and Definition keep the element text exactly as read, with no
                        // conversion. An empty element gives an empty string.
                        o.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ObjectId, PrincipalId and SchemaId are each parsed as Int32. A malformed
                        // value throws out of the whole read, and no partially built constraint is
                        // returned.
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id134_Definition))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // Definition is stored as raw text. Any escaped characters in the XML
                        // arrive already unescaped by the reader.
                        o.Definition = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((!paramsRead[6]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id137_ContainsFullTextIndexReference))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ContainsFullTextIndexReference is parsed on its own. It is not compared
                        // with the entries read into ReferencedFullTextIndexes.
                        o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((!paramsRead[7]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((!paramsRead[8]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id158_IsDisabled))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // IsDisabled and IsNotForReplication appear only in this check-constraint
                        // reader. The default-constraint reader below has no branches for them, so
                        // there they would go to UnknownNode.
                        o.IsDisabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((!paramsRead[9]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id159_IsNotForReplication))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsNotForReplication = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (((!paramsRead[10]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id160_ParentColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ParentColumnID uses paramsRead slot 10 here. The same field is slot 8 in
                        // the default-constraint reader, because each method numbers its slots by
                        // its own branch order.
                        o.ParentColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (((!paramsRead[11]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id149_IsSystemNamed))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsSystemNamed = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (((!paramsRead[12]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id150_IsTableConstraint))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsTableConstraint = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else {
                        // The expected-names list has thirteen entries, one for each branch above,
                        // including the wrapper element.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, " +
                                ":ContainsFullTextIndexReference, :ParentObjectID, :IsDisabled, :IsNotForReplication, :ParentColumnID, " +
                                ":IsSystemNamed, :IsTableConstraint");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, " +
                            ":ContainsFullTextIndexReference, :ParentObjectID, :IsDisabled, :IsNotForReplication, :ParentColumnID, " +
                            ":IsSystemNamed, :IsTableConstraint");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes the check constraint's end tag once every child has been handled.
            this.ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a default constraint in the same way as the check-constraint reader. It has the
        /// same full-text wrapper handling, but only ten scalar fields: it lacks IsDisabled and
        /// IsNotForReplication.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint Read29_SysDefaultConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id84_SysDefaultConstraint)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_4_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // There are eleven slots: slots 1 to 10 guard the scalar children, and the wrapper
            // branch again has no guard.
            bool[] paramsRead = new bool[11];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Repeated wrappers append to one list here too. The list is never created by
                    // this method, so a null ReferencedFullTextIndexes causes the wrapper's
                    // content to be skipped.
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries are appended in the order their elements
                                                // appear. Nil or typed entries are decided by
                                                // Read133_SysEntry, not by this loop.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((!paramsRead[1]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // The element text is taken as is. As with the other scalar fields, only
                        // the first Name element counts and any later one is passed to
                        // UnknownNode.
                        o.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id134_Definition))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Definition = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((!paramsRead[6]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id137_ContainsFullTextIndexReference))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((!paramsRead[7]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((!paramsRead[8]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id160_ParentColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // Here ParentColumnID sits at slot 8, right after ParentObjectID. The slot
                        // numbers of the following fields shift down by two compared with the
                        // check-constraint reader.
                        o.ParentColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((!paramsRead[9]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id149_IsSystemNamed))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsSystemNamed = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (((!paramsRead[10]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id150_IsTableConstraint))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsTableConstraint = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else {
                        // The expected-names list has eleven entries and omits IsDisabled and
                        // IsNotForReplication, which matches the branches of this reader.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, " +
                                ":ContainsFullTextIndexReference, :ParentObjectID, :ParentColumnID, :IsSystemNamed, :IsTableConstraint");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, " +
                            ":ContainsFullTextIndexReference, :ParentObjectID, :ParentColumnID, :IsSystemNamed, :IsTableConstraint");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes the default constraint's end tag and returns the filled object.
            this.ReadEndElement();
            return o;
        }

        /// <summary>
        /// Resolves the abstract definable-constraint base by looking at xsi:type. This reader
        /// never builds an object of its own: it either hands off to a concrete reader, returns
        /// null for a nil element, or throws.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint Read25_SysDefinableConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            // The switch only happens when checkType is true and an xsi:type is present. Without
            // one, control falls through to the nil test and then to the abstract-type exception.
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id83_SysDefinableConstraint)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    // An xsi:type naming the default constraint sends the read to that reader.
                    // checkType is false there because the type has already been matched here.
                    if (((object)(xsiType.Name) == (object)(this.id84_SysDefaultConstraint)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item))) {
                        return this.Read29_SysDefaultConstraint(isNullable, false);
                    }
                    // The check-constraint case works the same way. Each candidate is compared by
                    // both name and namespace, so the same local name in another namespace does
                    // not match.
                    if (((object)(xsiType.Name) == (object)(this.id85_SysCheckConstraint)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item))) {
                        return this.Read26_SysCheckConstraint(isNullable, false);
                    }
                    // Any other type name ends the read with an unknown-type exception. This
                    // includes types derived from neither of the two concrete constraints.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // A nil element returns null only when no xsi:type redirected the read to a subtype
            // above.
            if (isNull) return null;
            // If the element reaches here, it names the abstract type itself or carries no type,
            // and is not nil. An instance cannot be created in that case, so the read fails.
            throw this.CreateAbstractTypeException("SysDefinableConstraint", "");
        }

        /// <summary>
        /// Builds a unique constraint. It has the full-text wrapper list, eight scalar fields and a
        /// second list of unique-constraint columns, which it reads through the column reader
        /// below.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint Read28_SysUniqueConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id82_SysUniqueConstraint)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_4_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Unlike the full-text list, the column list is created if missing before any children
            // are read. As a result, UniqueConstraintColumns is never null on return, even for an
            // empty element.
            if ((o.UniqueConstraintColumns == null)) {
                o.UniqueConstraintColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> a_10_0 = o.UniqueConstraintColumns;
            // There are ten slots. Slots 1 to 8 guard the scalar children. Neither list wrapper
            // uses a slot, so repeated wrappers keep appending.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // A nil full-text wrapper is consumed and left out. The existing list, or
                        // its null value, stays as it was.
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // As in the other constraint readers, a null full-text list or an
                            // empty wrapper is skipped whole. Entries are only collected into a
                            // list that already exists.
                            if (((a_1_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry is read with nullable and type
                                                // checks on and then appended in document order.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((!paramsRead[1]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((!paramsRead[6]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id107_UniqueIndexID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // UniqueIndexID appears only in this reader among the constraint types
                        // here. It is parsed as an Int32 like the other IDs.
                        o.UniqueIndexID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((!paramsRead[7]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id149_IsSystemNamed))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsSystemNamed = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((!paramsRead[8]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id150_IsTableConstraint))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsTableConstraint = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((object)(this.Reader.LocalName) == (object)(this.id161_UniqueConstraintColumns)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // A nil column wrapper is consumed without touching the list. Any other
                        // wrapper is read into the list, which is created here again if a setter
                        // or earlier step left it null.
                        if (!this.ReadNull()) {
                            if ((o.UniqueConstraintColumns == null)) {
                                o.UniqueConstraintColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>();
                            }
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> a_9_0_0 = o.UniqueConstraintColumns;
                            // An empty wrapper such as <UniqueConstraintColumns/> adds nothing but
                            // must still be skipped so the outer loop moves on.
                            if (this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations2 = 0;
                                int readerCount2 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only SysUniqueConstraintColumn children are collected.
                                        // Other elements or text inside the wrapper go to
                                        // UnknownNode with no target object.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id162_SysUniqueConstraintColumn)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_9_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each column is read with both nullable and type
                                                // checking. A nil column therefore adds a null item,
                                                // and a column with a foreign xsi:type throws. For
                                                // example, three column elements give three items in
                                                // their document order.
                                                a_9_0_0.Add(this.Read27_SysUniqueConstraintColumn(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysUniqueConstraintColumn");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysUniqueConstraintColumn");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations2, ref readerCount2);
                                }
                                // This closes the column wrapper. The outer loop continues with
                                // the constraint's remaining children.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // The expected-names list has ten entries, covering both list wrappers and
                        // the eight scalar fields.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :Unique" +
                                "IndexID, :IsSystemNamed, :IsTableConstraint, :UniqueConstraintColumns");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :Unique" +
                            "IndexID, :IsSystemNamed, :IsTableConstraint, :UniqueConstraintColumns");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes the unique constraint's end tag after both lists and the scalars have
            // been read.
            this.ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds one unique-constraint column. It reads the same six scalar fields, with the same
        /// conversions, as the primary-key column reader, and differs only in the result type and
        /// the xsi:type name it accepts.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn Read27_SysUniqueConstraintColumn(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if ((checkType && (!(xsiType == null)))) {
                if (((object)(xsiType.Name) != (object)(this.id162_SysUniqueConstraintColumn)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn();
            // This method has the same six slots as the primary-key column reader, so only the
            // first occurrence of each child is stored.
            bool[] paramsRead = new bool[6];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // IndexColumnID and ColumnID are parsed as Int32. Their values are not checked
                    // against each other or against any table here.
                    if (((!paramsRead[0]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id153_IndexColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IndexColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if (((!paramsRead[1]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id116_ColumnID))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((!paramsRead[2]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id154_KeyOrdinal))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // KeyOrdinal must fit a byte, 0 to 255. Text such as "300" makes ToByte
                        // throw and aborts the whole constraint read.
                        o.KeyOrdinal = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((!paramsRead[3]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id155_IsDescendingKey))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsDescendingKey = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((!paramsRead[4]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id156_IsIncludedColumn))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // IsIncludedColumn accepts "true", "false", "1" or "0". Any other spelling
                        // throws.
                        o.IsIncludedColumn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((!paramsRead[5]) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id157_PartitionOrdinal))) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.PartitionOrdinal = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else {
                        // This receives unknown or repeated children. The list of six expected
                        // names is the same as the primary-key column reader's.
                        this.UnknownNode(((object)(o)), ":IndexColumnID, :ColumnID, :KeyOrdinal, :IsDescendingKey, :IsIncludedColumn, :PartitionOrdinal");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":IndexColumnID, :ColumnID, :KeyOrdinal, :IsDescendingKey, :IsIncludedColumn, :PartitionOrdinal");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes the column's end tag. The enclosing wrapper loop in the
            // unique-constraint reader then sees the next column or the wrapper's end tag.
            this.ReadEndElement();
            return o;
        }
    }
}
