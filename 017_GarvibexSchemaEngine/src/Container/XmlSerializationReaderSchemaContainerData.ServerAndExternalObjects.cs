/*
 * Turns XML elements into schema element objects: comments, collations, linked servers, server
 * principals, and external tables, data sources and file formats. Every reader takes the element
 * under the shared Reader cursor, checks xsi:type and xsi:nil, builds a new object and then walks
 * the child elements in any order, matching each by local name and namespace and converting its
 * text with XmlConvert. A per-method paramsRead array lets only the first element of each scalar
 * name through; repeats, attributes and unexpected nodes go to UnknownNode. The first four readers
 * also fill the object's ReferencedFullTextIndexes list in place by calling Read133_SysEntry once
 * per entry. Each reader needs the cursor on its element's start tag and leaves it just after the
 * matching end tag. Warning 1591, about missing XML documentation on public members, is switched
 * off for the file.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {

        /// <summary>
        /// Returns null only when isNullable is true and the element carries xsi:nil="true";
        /// otherwise it returns a new SysComment, and properties with no child element keep
        /// whatever the constructor gave them.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment Read125_SysComment(bool isNullable, bool checkType) {
            // xsi:type has to be read here, before ReadNull, because a nil element is consumed by
            // ReadNull and its attributes are then out of reach.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // When isNullable is false the nil attribute is never looked at, so a nil element
                // is parsed as an ordinary element.
                isNull = this.ReadNull();
            }
            // A missing xsi:type passes as the expected type. A present one must match both name
            // and namespace exactly, so any other type name, related or not, throws.
            if ((checkType && (!(xsiType == null)))) {
                if (((xsiType.Name != this.id19_SysComment)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // The type check runs before this return, so a nil element with a wrong xsi:type still
            // throws instead of yielding null.
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Slot 0 belongs to ReferencedFullTextIndexes, which is read without a flag; slots 1
            // to 3 guard ObjectID, Text and IsEncrypted so that only the first of each is taken.
            bool[] paramsRead = new bool[4];
            // No attribute sets a property. Namespace declarations are skipped quietly and every
            // other attribute goes to UnknownNode.
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // The attribute loop leaves the cursor on the last attribute, so it has to return to
            // the element before IsEmptyElement and ReadStartElement can refer to it.
            this.Reader.MoveToElement();
            // A self-closing <SysComment/> yields an object holding only constructor defaults,
            // with the reader already past it.
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            // ReadStartElement consumes the start tag, and MoveToContent skips whitespace,
            // comments and processing instructions so the loop test sees the first real child.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // The counter pair feeds CheckReaderCount, which watches that each pass moves the
            // reader on, so a node that nothing consumes cannot spin the loop forever.
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            // The loop stops at this element's end tag or at end of input. Because every pass
            // tests all known names, the children may come in any order.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement)
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // The list element has no paramsRead flag, so a second
                    // ReferencedFullTextIndexes element appends more entries to the same list
                    // instead of being refused.
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes)
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // A list element marked xsi:nil is consumed by ReadNull and leaves the
                        // list exactly as the constructor made it.
                        if (!ReadNull()) {
                            // The list is filled in place through the property getter and the
                            // property is never assigned. If the getter returns null, the whole
                            // element is skipped and its entries are lost.
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // An empty <ReferencedFullTextIndexes/> is also skipped, and the list
                            // keeps any entries added by an earlier list element.
                            if (((a_1_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                // The inner loop runs to the list element's own end tag and has
                                // its own counter pair for CheckReaderCount.
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    // Only SysEntry elements in the same namespace become items.
                                    // Text and any other element go to UnknownNode with no target
                                    // object, and the loop goes on.
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each call reads one entry with nil and type checks
                                                // on, and its result is appended as returned, so
                                                // document order is kept: three SysEntry children
                                                // give three Add calls in that order.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    // Whitespace after the entry is skipped before the loop test
                                    // and the progress check.
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // This consumes </ReferencedFullTextIndexes> so the outer loop
                                // resumes at the next sibling.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // First one wins: for <ObjectID>42</ObjectID> followed by
                        // <ObjectID>7</ObjectID>, the first sets ObjectId to 42 and the flag, so
                        // the second fails this test and falls through to UnknownNode.
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id106_ObjectID) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            // ReadElementString throws if the element has child elements. ToInt32
                            // parses invariant digits with surrounding whitespace allowed, so " 42
                            // " gives 42, while "4.0" throws FormatException and "2147483648"
                            // throws OverflowException.
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id441_Text) 
                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                // The text is kept as read, and an empty <Text/> gives an empty
                                // string rather than null.
                                o.Text = this.Reader.ReadElementString();
                                paramsRead[2] = true;
                            }
                            else {
                                if (((paramsRead[3] == false) 
                                            && ((this.Reader.LocalName == this.id442_IsEncrypted) 
                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                    // ToBoolean accepts only "true", "false", "1" and "0" after
                                    // trimming, so "True" or "yes" throws FormatException.
                                    o.IsEncrypted = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    // Reached for unknown names and for a repeat of a name already
                                    // flagged. UnknownNode receives the object and the list of
                                    // expected names for its report, and moves past the node.
                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :Text, :IsEncrypted");
                                }
                            }
                        }
                    }
                }
                else {
                    // Non-element content placed directly inside the element, such as loose text
                    // between children, is handed to UnknownNode as well.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :Text, :IsEncrypted");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes </SysComment>, leaving the reader on whatever follows, as the caller
            // expects.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Follows the same path as Read125_SysComment, including the in-place
        /// ReferencedFullTextIndexes list, but Name is its only scalar child.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation Read126_SysCollation(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // The accepted xsi:type name is the collation's own id field, compared together
                // with the shared namespace.
                if (((xsiType.Name != this.id18_SysCollation)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Slot 0 again stands for the unflagged list and slot 1 guards Name, so the array has
            // two slots.
            bool[] paramsRead = new bool[2];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty collation element returns with Name left at its constructor value.
            if ((this.Reader.IsEmptyElement == true)) {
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
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // As in the comment reader, a nil list element leaves the list untouched.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // A null list from the getter or an empty list element both skip the
                            // whole element.
                            if (((a_1_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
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
                                        // Entries other than SysEntry in the expected namespace
                                        // are reported through UnknownNode and dropped.
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries are appended in document order, after any
                                                // added by an earlier list element.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // For <Name>A</Name><Name>B</Name>, Name becomes "A" and the second
                        // element goes to UnknownNode.
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id5_Name) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            // The expected-name list given to UnknownNode names just the two
                            // children this type accepts.
                            UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name");
                        }
                    }
                }
                else {
                    // Loose text or other non-element nodes inside the collation element land
                    // here.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the collation's end tag before returning the filled object.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Same layout as the comment reader: the in-place list plus three flagged scalars,
        /// ServerID, Name and DataSource.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer Read127_SysLinkedServer(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // The type check uses this reader's own id field for the expected name, together
                // with the shared namespace.
                if (((xsiType.Name != this.id17_SysLinkedServer)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Slot 0 is the unflagged list; slots 1 to 3 guard ServerID, Name and DataSource.
            bool[] paramsRead = new bool[4];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // A self-closing element returns the object with no list entries and default scalars.
            if ((this.Reader.IsEmptyElement == true)) {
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
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // A nil list element is consumed and changes nothing.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // Skipping here also throws away every SysEntry under the element.
                            if (((a_1_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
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
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each entry read is appended; repeated list
                                                // elements keep adding to the same list.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // The ServerID branch is only tried after the list name failed to match,
                        // and only while its flag is clear.
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id443_ServerID) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            // Text " 12 " gives 12; an empty element or a non-integer value throws
                            // from ToInt32.
                            o.ServerID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id5_Name) 
                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                // Name is taken as raw element text, with no trimming.
                                o.Name = this.Reader.ReadElementString();
                                paramsRead[2] = true;
                            }
                            else {
                                if (((paramsRead[3] == false) 
                                            && ((this.Reader.LocalName == this.id444_DataSource) 
                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                    // DataSource is also raw text, and an empty element stores an
                                    // empty string.
                                    o.DataSource = this.Reader.ReadElementString();
                                    paramsRead[3] = true;
                                }
                                else {
                                    // Repeats of ServerID, Name or DataSource and any unknown
                                    // child end up here.
                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ServerID, :Name, :DataSource");
                                }
                            }
                        }
                    }
                }
                else {
                    // Non-element nodes between children are handed to UnknownNode with the same
                    // expected-name list.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ServerID, :Name, :DataSource");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the linked server's end tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Same shape as the collation reader: the in-place ReferencedFullTextIndexes list and one
        /// flagged Name.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal Read128_SysServerPrincipal(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // Only this reader's own type name in the shared namespace passes when an xsi:type
                // is present.
                if (((xsiType.Name != this.id16_SysServerPrincipal)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Two slots: 0 for the unflagged list and 1 for Name.
            bool[] paramsRead = new bool[2];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty principal element returns straight away with defaults.
            if ((this.Reader.IsEmptyElement == true)) {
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
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // A nil list element leaves the list as constructed.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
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
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_1_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries are added in document order via
                                                // Read133_SysEntry with nil and type checks enabled.
                                                a_1_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Only the first Name element is stored; later ones go to UnknownNode.
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id5_Name) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            // Unknown or repeated children are reported with the two accepted
                            // names.
                            UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name");
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the principal's end tag so the caller continues at the next sibling.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Has no list member; all sixteen children are scalars, tried in a fixed chain where each
        /// element is tested against names in order until one matches and its flag is clear.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable Read141_SysExternalTable(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // The expected xsi:type name comes from this reader's own id field.
                if (((xsiType.Name != this.id78_SysExternalTable)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable();
            // Here slot 0 is a real guard (for Name), since no list uses it; each of slots 0 to 15
            // stops a second element of its name.
            bool[] paramsRead = new bool[16];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // A self-closing external table element returns with every member at its constructor
            // value.
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            // Children may come in any order; the chain position only decides the order of tests,
            // not the order of the input.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // The first Name wins, and an empty element stores an empty string.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else {
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id106_ObjectID) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            // ObjectID, PrincipalID, SchemaID and ParentObjectID below all go
                            // through ToInt32, so each must be a whole number within the Int32
                            // range or the read throws.
                            o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id119_PrincipalID) 
                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if (((paramsRead[3] == false) 
                                            && ((this.Reader.LocalName == this.id127_SchemaID) 
                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                    o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (((paramsRead[4] == false) 
                                                && ((this.Reader.LocalName == this.id128_ParentObjectID) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                        // ParentObjectID is read the same way; " 5 " gives 5.
                                        o.ParentObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if (((paramsRead[5] == false) 
                                                    && ((this.Reader.LocalName == this.id131_UsesAnsiNulls) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                            // UsesAnsiNulls accepts only "true", "false", "1" or
                                            // "0".
                                            o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if (((paramsRead[6] == false) 
                                                        && ((this.Reader.LocalName == this.id292_DataSourceId) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                // DataSourceId and FileFormatId are plain Int32
                                                // values copied from text; nothing here checks that
                                                // they match any other object.
                                                o.DataSourceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (((paramsRead[7] == false) 
                                                            && ((this.Reader.LocalName == this.id293_FileFormatId) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                    o.FileFormatId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if (((paramsRead[8] == false) 
                                                                && ((this.Reader.LocalName == this.id294_Location) 
                                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                        // Location and RejectType are stored as raw text
                                                        // with no conversion.
                                                        o.Location = this.Reader.ReadElementString();
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if (((paramsRead[9] == false) 
                                                                    && ((this.Reader.LocalName == this.id295_RejectType) 
                                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                            o.RejectType = this.Reader.ReadElementString();
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if (((paramsRead[10] == false) 
                                                                        && ((this.Reader.LocalName == this.id296_RejectValue) 
                                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                o.RejectValue = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if (((paramsRead[11] == false) 
                                                                            && ((this.Reader.LocalName == this.id297_RejectSampleValue) 
                                                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                    o.RejectSampleValue = new System.Nullable<double>(System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString()));
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if (((paramsRead[12] == false) 
                                                                                && ((this.Reader.LocalName == this.id298_DistributionType) 
                                                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                        // The text is parsed as a byte and cast straight to
                                                                        // the enum: "2" gives the enum value 2 whether or
                                                                        // not a named member has that value, while "300" or
                                                                        // "-1" throws OverflowException.
                                                                        o.DistributionType = new System.Nullable<Garvibex.SchemaEngine.Enumerations.SchemaElements.DistributionType>(((Garvibex.SchemaEngine.Enumerations.SchemaElements.DistributionType)(System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString()))));
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if (((paramsRead[13] == false) 
                                                                                    && ((this.Reader.LocalName == this.id299_ShardingColId) 
                                                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                            // ShardingColId follows the same Int32 rules as the
                                                                            // other id fields.
                                                                            o.ShardingColId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if (((paramsRead[14] == false) 
                                                                                        && ((this.Reader.LocalName == this.id300_RemoteSchemaName) 
                                                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                                // RemoteSchemaName and RemoteObjectName are raw
                                                                                // strings, and the first element of each name wins.
                                                                                o.RemoteSchemaName = this.Reader.ReadElementString();
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                if (((paramsRead[15] == false) 
                                                                                            && ((this.Reader.LocalName == this.id301_RemoteObjectName) 
                                                                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                                    o.RemoteObjectName = this.Reader.ReadElementString();
                                                                                    paramsRead[15] = true;
                                                                                }
                                                                                else {
                                                                                    // Reached for unknown names and for any repeat of
                                                                                    // the sixteen flagged names; the message lists all
                                                                                    // sixteen.
                                                                                    UnknownNode(((object)(o)), ":Name, :ObjectId, :PrincipalId, :SchemaId, :ParentObjectId, :UsesAnsiNulls, :DataSourceId, :FileFormatId, :Location, :RejectType, :RejectValue, :RejectSampleValue, :DistributionType, :ShardingColId, :RemoteSchemaName, :RemoteObjectName");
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
                    // Non-element content directly under the external table element is reported
                    // the same way.
                    UnknownNode(((object)(o)), ":Name, :ObjectId, :PrincipalId, :SchemaId, :ParentObjectId, :UsesAnsiNulls, :DataSourceId, :FileFormatId, :Location, :RejectType, :RejectValue, :RejectSampleValue, :DistributionType, :ShardingColId, :RemoteSchemaName, :RemoteObjectName");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the external table's end tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Eight scalar children, no list; like the external table reader, slot 0 is a real guard,
        /// here for DataSourceId.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource Read139_SysExternalDataSource(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // Only this reader's own type name in the shared namespace is accepted when an
                // xsi:type is present.
                if (((xsiType.Name != this.id17_SysExternalDataSource)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource();
            // Eight slots, one for each child, all flagged so only the first of each name is
            // stored.
            bool[] paramsRead = new bool[8];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if ((this.Reader.IsEmptyElement == true)) {
                // An empty data source element keeps every member at its constructor value.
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
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id292_DataSourceId) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // DataSourceId must parse as an Int32; " 3 " gives 3.
                        o.DataSourceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id5_Name) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id294_Location) 
                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                // Location is kept as raw text.
                                o.Location = this.Reader.ReadElementString();
                                paramsRead[2] = true;
                            }
                            else {
                                if (((paramsRead[3] == false) 
                                            && ((this.Reader.LocalName == this.id501_DataSourceType) 
                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                    // DataSourceType is stored as the raw byte, so only 0 to 255
                                    // parse and "256" throws OverflowException.
                                    o.DataSourceType = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (((paramsRead[4] == false) 
                                                && ((this.Reader.LocalName == this.id502_ResourceManagerLocation) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                        // ResourceManagerLocation is raw text; an empty element
                                        // gives an empty string.
                                        o.ResourceManagerLocation = this.Reader.ReadElementString();
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if (((paramsRead[5] == false) 
                                                    && ((this.Reader.LocalName == this.id302_CredentialId) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                            // CredentialId must be a valid Int32 and is stored as
                                            // it is.
                                            o.CredentialId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if (((paramsRead[6] == false) 
                                                        && ((this.Reader.LocalName == this.id11_DatabaseName) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                // DatabaseName and ShardMapName are raw strings
                                                // taken from the first element of each name.
                                                o.DatabaseName = this.Reader.ReadElementString();
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (((paramsRead[7] == false) 
                                                            && ((this.Reader.LocalName == this.id503_ShardMapName) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                    o.ShardMapName = this.Reader.ReadElementString();
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    // Unknown names and repeats of the eight accepted
                                                    // ones are handed to UnknownNode.
                                                    UnknownNode(((object)(o)), ":DataSourceId, :Name, :Location, :DataSourceType, :ResourceManagerLocation, :CredentialId, :DatabaseName, :ShardMapName");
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
                    // Loose text or other non-element nodes inside the data source element go
                    // here.
                    UnknownNode(((object)(o)), ":DataSourceId, :Name, :Location, :DataSourceType, :ResourceManagerLocation, :CredentialId, :DatabaseName, :ShardMapName");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the data source's end tag before the object is returned.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Eleven scalar children, no list; slot 0 guards FileFormatId and each later slot guards
        /// the next name in the chain.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat Read140_SysExternalFileFormat(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // Only this reader's own type name in the shared namespace is accepted when an
                // xsi:type is present.
                if (((xsiType.Name != this.id16_SysExternalFileFormat)
                     || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat();
            // Eleven slots, one for each accepted child name.
            bool[] paramsRead = new bool[11];
            while (this.Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(this.Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if ((this.Reader.IsEmptyElement == true)) {
                // A self-closing file format element returns with defaults throughout.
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
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id293_FileFormatId) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // FileFormatId must parse as an Int32, and the first one wins.
                        o.FileFormatId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id5_Name) 
                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id504_FormatType) 
                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                // FormatType is kept as raw text; no check limits it to known
                                // values.
                                o.FormatType = this.Reader.ReadElementString();
                                paramsRead[2] = true;
                            }
                            else {
                                if (((paramsRead[3] == false) 
                                            && ((this.Reader.LocalName == this.id505_FieldTerminator) 
                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                    // The reader has already resolved character references, so an
                                    // escaped tab such as "&#9;" arrives as the tab character
                                    // itself.
                                    o.FieldTerminator = this.Reader.ReadElementString();
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (((paramsRead[4] == false) 
                                                && ((this.Reader.LocalName == this.id506_StringDelimiter) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                        // StringDelimiter is taken as the element text; an empty
                                        // element gives an empty string, not null.
                                        o.StringDelimiter = this.Reader.ReadElementString();
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if (((paramsRead[5] == false) 
                                                    && ((this.Reader.LocalName == this.id507_DateFormat) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                            // DateFormat is stored as text and is not checked
                                            // against any pattern here.
                                            o.DateFormat = this.Reader.ReadElementString();
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if (((paramsRead[6] == false) 
                                                        && ((this.Reader.LocalName == this.id508_UseTypeDefault) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                // UseTypeDefault accepts only "true", "false", "1"
                                                // or "0"; anything else throws.
                                                o.UseTypeDefault = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if (((paramsRead[7] == false) 
                                                            && ((this.Reader.LocalName == this.id509_SerdeMethod) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                    // SerdeMethod is raw element text.
                                                    o.SerdeMethod = this.Reader.ReadElementString();
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if (((paramsRead[8] == false) 
                                                                && ((this.Reader.LocalName == this.id510_RowTerminator) 
                                                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                        // RowTerminator is the element text as the reader
                                                        // returns it.
                                                        o.RowTerminator = this.Reader.ReadElementString();
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if (((paramsRead[9] == false) 
                                                                    && ((this.Reader.LocalName == this.id511_Encoding) 
                                                                        && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                            // Encoding is stored as a string name and is not
                                                            // checked against any encoding table here.
                                                            o.Encoding = this.Reader.ReadElementString();
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if (((paramsRead[10] == false) 
                                                                        && ((this.Reader.LocalName == this.id231_DataCompression) 
                                                                            && (this.Reader.NamespaceURI == this.id2_Item)))) {
                                                                // DataCompression is raw text, and the first element
                                                                // of the name wins.
                                                                o.DataCompression = this.Reader.ReadElementString();
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                // Unknown names and repeats of the eleven accepted
                                                                // ones go to UnknownNode with this list.
                                                                UnknownNode(((object)(o)), ":FileFormatId, :Name, :FormatType, :FieldTerminator, :StringDelimiter, :DateFormat, :UseTypeDefault, :SerdeMethod, :RowTerminator, :Encoding, :DataCompression");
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
                    // Non-element nodes directly under the file format element are reported the
                    // same way.
                    UnknownNode(((object)(o)), ":FileFormatId, :Name, :FormatType, :FieldTerminator, :StringDelimiter, :DateFormat, :UseTypeDefault, :SerdeMethod, :RowTerminator, :Encoding, :DataCompression");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the file format's end tag, leaving the reader on the next sibling for the
            // caller.
            ReadEndElement();
            return o;
        }
    }
}

#pragma warning restore 1591
