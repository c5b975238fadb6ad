/*
 * Reads schema-element objects from XML for a serialization reader. Two methods build
 * procedure-parameter objects from their child elements, and one reads an abstract sub-entry by
 * following its xsi:type to the matching concrete reader. Each reader checks xsi:type first,
 * honours xsi:nil when asked to, and reports stray attributes or children through UnknownNode. It
 * then walks child elements in any order until the parent's end tag. All of them share the single
 * Reader cursor: each expects to start on its element's start tag, and on the normal path it
 * leaves the cursor after that element's end tag. Element names and namespaces are matched by
 * comparing string references against the id fields, not by comparing text.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Collections.Generic;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Builds a SysSystemProcedureParameter from the current element and returns null only when
        /// isNullable is set and the element is marked nil. When checkType is true, an xsi:type
        /// other than this type's own name in the id2_Item namespace throws rather than being
        /// dispatched, so this reader accepts no derived types. Children may come in any order. The
        /// ReferencedFullTextIndexes child goes through Read133_SysEntry for each entry, and every
        /// scalar child is parsed with XmlConvert into its property.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter Read131_SysSystemProcedureParameter(bool isNullable, bool checkType) {
            // The xsi:type is fetched only when the caller wants type checking. With checkType
            // false the later type test is skipped, which is how Read3_SysSubEntry-style
            // dispatchers call concrete readers after they have already matched the type.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if ((isNullable == true)) {
                // ReadNull runs before the type test, but its result is used only after the test.
                // A nil element with a wrong xsi:type therefore still throws instead of returning
                // null.
                isNull = this.ReadNull();
            }
            if (((checkType == true) 
                        && (xsiType != null))) {
                // Names are compared as object references, so a match needs the very string
                // instance held in the id field. Two equal strings held as different instances
                // would not match here.
                if ((((object)(xsiType.Name) != (object)(this.id15_SysSystemProcedureParameter)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            // The object is created before any content is read, so an empty element or one with no
            // known children still yields an instance holding whatever defaults its constructor
            // sets.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter();
            // The list is taken from the new object's own property, and later items are appended
            // to it in place; no new list is assigned back. If the property returns null, the
            // ReferencedFullTextIndexes branch skips the whole element and nothing is collected.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // There is one flag per member position. Slot 0 belongs to the list and is never set,
            // so ReferencedFullTextIndexes may appear several times and each occurrence appends
            // more entries. Slots 1 to 14 each admit their scalar element once. A second Name
            // element, for example, fails the !paramsRead[1] test, falls through every branch, and
            // is reported by UnknownNode instead of overwriting the first value.
            bool[] paramsRead = new bool[15];
            // This type takes no attributes. Every attribute except namespace declarations is
            // handed to UnknownNode along with the object being built.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // The attribute loop leaves the cursor on an attribute, so this step moves it back to
            // the element. Without it, IsEmptyElement and ReadStartElement would act on the wrong
            // node.
            this.Reader.MoveToElement();
            // For a self-closing element such as <SysSystemProcedureParameter/>, Skip moves past
            // it and the default-filled object is returned. Calling ReadStartElement here would
            // have no end tag to match later.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            // MoveToContent skips whitespace, comments and processing instructions, so the loop
            // test below sees the first real child or the closing tag.
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            // The iteration counter and the starting ReaderCount are captured once before the
            // loop. CheckReaderCount compares against them on each pass so the base class can
            // track whether the reader is still moving forward.
            int readerCount0 = this.ReaderCount;
            // The loop ends at this element's end tag, or at NodeType None when the input runs
            // out. Each pass must consume exactly one child node or report it, so that the cursor
            // advances.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // If ReferencedFullTextIndexes carries xsi:nil, ReadNull deals with it and
                        // the list is left untouched rather than cleared.
                        if ((this.ReadNull() == false)) {
                            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = a_0;
                            // An empty <ReferencedFullTextIndexes/> is skipped whole, which leaves
                            // the list as it was. A null list also leads to a skip, so its
                            // children are never read.
                            if (((a_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                // The inner loop has its own counters, so progress through the
                                // list children is tracked separately from the outer loop over the
                                // parameter's members.
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry) 
                                                    && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry child is read as nullable with type
                                                // checking on. A nil entry therefore adds a null
                                                // item to the list, and a child carrying a derived
                                                // xsi:type is left to Read133_SysEntry to resolve.
                                                a_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // A child element with any other name inside the list
                                            // is reported with no owning object. The hint string
                                            // names the only element expected at this point.
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // This closes ReferencedFullTextIndexes, after which the outer
                                // loop continues with the parameter's next member.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if ((!paramsRead[1] 
                                && (object)(this.Reader.LocalName) == (object)(this.id5_Name) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // ReadElementString returns the text content, so <Name/> sets an empty
                        // string rather than null. An element with child elements inside it would
                        // throw.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if ((!paramsRead[2] 
                                && (object)(this.Reader.LocalName) == (object)(this.id106_ObjectID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // XmlConvert.ToInt32 throws FormatException on text that is not an integer
                        // and OverflowException outside the Int32 range. Nothing catches either
                        // exception, so one bad value aborts the whole read.
                        o.ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if ((!paramsRead[3] 
                                && (object)(this.Reader.LocalName) == (object)(this.id400_ParameterID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ParameterID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if ((!paramsRead[4] 
                                && (object)(this.Reader.LocalName) == (object)(this.id199_UserTypeID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.UserTypeID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if ((!paramsRead[5] 
                                && (object)(this.Reader.LocalName) == (object)(this.id342_MaxLength) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // MaxLength is parsed as Int16, so text such as "40000", which fits an
                        // int, still overflows here because the limit is 32767.
                        o.MaxLength = System.Xml.XmlConvert.ToInt16(this.Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if ((!paramsRead[6] 
                                && (object)(this.Reader.LocalName) == (object)(this.id343_Precision) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // Precision and Scale are bytes: "38" parses, while "-1" or "300" throws
                        // OverflowException because the range is 0 to 255.
                        o.Precision = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if ((!paramsRead[7] 
                                && (object)(this.Reader.LocalName) == (object)(this.id344_Scale) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Scale = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if ((!paramsRead[8] 
                                && (object)(this.Reader.LocalName) == (object)(this.id401_IsOutput) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0", with
                        // surrounding whitespace trimmed. "True" or "yes" throws FormatException.
                        o.IsOutput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if ((!paramsRead[9] 
                                && (object)(this.Reader.LocalName) == (object)(this.id402_IsCursorRef) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsCursorRef = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if ((!paramsRead[10] 
                                && (object)(this.Reader.LocalName) == (object)(this.id403_HasDefaultValue) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.HasDefaultValue = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if ((!paramsRead[11] 
                                && (object)(this.Reader.LocalName) == (object)(this.id404_DefaultValue) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // DefaultValue is read as an object whose runtime type comes from its
                        // xsi:type, since checkType is true. isNullable is false, so no separate
                        // nil test happens at this level.
                        o.DefaultValue = this.Read1_Object(false, true);
                        paramsRead[11] = true;
                    }
                    else if ((!paramsRead[12] 
                                && (object)(this.Reader.LocalName) == (object)(this.id405_IsReadonly) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsReadonly = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if ((!paramsRead[13] 
                                && (object)(this.Reader.LocalName) == (object)(this.id395_IsXmlDocument) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsXmlDocument = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if ((!paramsRead[14] 
                                && (object)(this.Reader.LocalName) == (object)(this.id384_XmlCollectionID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.XmlCollectionID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else {
                        // An element that matches no branch is reported here. This also covers a
                        // repeated scalar whose flag is already set, as well as names in another
                        // namespace.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                    }
                }
                else {
                    // Text, CDATA and other non-element content between the members is reported
                    // against the object rather than stored.
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // This consumes the parameter's own end tag, so the caller resumes at the next
            // sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysUserSystemProcedureParameter with the same member layout, order rules and
        /// parsing as Read131_SysSystemProcedureParameter. The two differ only in the concrete type
        /// created and in the type name expected, id14_Item. Any change to the member list or its
        /// flags has to be made in both methods to keep them consistent.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter Read132_Item(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if ((isNullable == true)) {
                isNull = this.ReadNull();
            }
            if (((checkType == true) 
                        && (xsiType != null))) {
                // Only this exact type name in the id2_Item namespace passes. Any other xsi:type,
                // including a related parameter type, throws.
                if ((((object)(xsiType.Name) != (object)(this.id14_Item)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter();
            // As in the sibling reader, entries are appended straight into the object's own list,
            // and a null list means the entries are skipped.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Slot 0 is again left unused so the list element can repeat, while slots 1 to 14
            // admit each scalar element once.
            bool[] paramsRead = new bool[15];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty element returns the object with constructor defaults and no indexes.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            // These counters belong to this method's outer loop. They are kept apart from the
            // inner loop's counters, which are captured when the list is entered.
            int readerCount2 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if ((this.ReadNull() == false)) {
                            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = a_0;
                            if (((a_0_0 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                // A nil-free but empty list element, or a null list, is passed
                                // over as a whole.
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations3 = 0;
                                int readerCount3 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry) 
                                                    && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries come from the same Read133_SysEntry reader
                                                // as in the sibling method, so nil entries become
                                                // null items.
                                                a_0_0.Add(this.Read133_SysEntry(true, true));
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
                                    this.CheckReaderCount(ref whileIterations3, ref readerCount3);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if ((!paramsRead[1] 
                                && (object)(this.Reader.LocalName) == (object)(this.id5_Name) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if ((!paramsRead[2] 
                                && (object)(this.Reader.LocalName) == (object)(this.id106_ObjectID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if ((!paramsRead[3] 
                                && (object)(this.Reader.LocalName) == (object)(this.id400_ParameterID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.ParameterID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if ((!paramsRead[4] 
                                && (object)(this.Reader.LocalName) == (object)(this.id199_UserTypeID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.UserTypeID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if ((!paramsRead[5] 
                                && (object)(this.Reader.LocalName) == (object)(this.id342_MaxLength) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // MaxLength is limited to the Int16 range here as well, while Precision
                        // and Scale below are limited to bytes.
                        o.MaxLength = System.Xml.XmlConvert.ToInt16(this.Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if ((!paramsRead[6] 
                                && (object)(this.Reader.LocalName) == (object)(this.id343_Precision) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Precision = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if ((!paramsRead[7] 
                                && (object)(this.Reader.LocalName) == (object)(this.id344_Scale) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.Scale = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if ((!paramsRead[8] 
                                && (object)(this.Reader.LocalName) == (object)(this.id401_IsOutput) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsOutput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if ((!paramsRead[9] 
                                && (object)(this.Reader.LocalName) == (object)(this.id402_IsCursorRef) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsCursorRef = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if ((!paramsRead[10] 
                                && (object)(this.Reader.LocalName) == (object)(this.id403_HasDefaultValue) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.HasDefaultValue = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if ((!paramsRead[11] 
                                && (object)(this.Reader.LocalName) == (object)(this.id404_DefaultValue) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // The default value is read polymorphically from its xsi:type, just as in
                        // the sibling reader.
                        o.DefaultValue = this.Read1_Object(false, true);
                        paramsRead[11] = true;
                    }
                    else if ((!paramsRead[12] 
                                && (object)(this.Reader.LocalName) == (object)(this.id405_IsReadonly) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsReadonly = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if ((!paramsRead[13] 
                                && (object)(this.Reader.LocalName) == (object)(this.id395_IsXmlDocument) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.IsXmlDocument = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if ((!paramsRead[14] 
                                && (object)(this.Reader.LocalName) == (object)(this.id384_XmlCollectionID) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o.XmlCollectionID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else {
                        // Unmatched or repeated members are handed to UnknownNode with the same
                        // list of expected names as the sibling method.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :ParameterID, :UserTypeID, :MaxLength, :Precision, :Scale, :IsOutput, :IsCursorRef, :HasDefaultValue, :DefaultValue, :IsReadonly, :IsXmlDocument, :XmlCollectionID");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Closing the element here leaves the cursor at the next sibling for the caller.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// SysSubEntry is never built directly: this method only routes to a concrete reader chosen
        /// by xsi:type. For example, xsi:type="SysIndexColumn" in the id2_Item namespace leads to
        /// Read67_SysIndexColumn(isNullable, false). The concrete reader's result is cast back to
        /// SysSubEntry and returned, and it is passed checkType false because the type has already
        /// been matched. The tests run top to bottom and the first match wins. An unlisted type
        /// name throws an unknown-type exception.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysSubEntry Read3_SysSubEntry(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if ((isNullable == true)) {
                // The nil test happens before any dispatch, but its result is consulted only when
                // no derived type matched. A nil element that names a concrete type still goes to
                // that type's reader, which receives the same isNullable flag.
                isNull = this.ReadNull();
            }
            if (((checkType == true) 
                        && (xsiType != null))) {
                // The dispatch chain is entered only when xsi:type is present and is not
                // SysSubEntry itself. A missing xsi:type, or one naming the base type, drops
                // through to the null test and the abstract-type exception.
                if ((((object)(xsiType.Name) != (object)(this.id200_SysSubEntry)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    if ((((object)(xsiType.Name) == (object)(this.id152_SysSecurityPredicate)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read143_SysSecurityPredicate(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id201_SysFullTextPropertyListEntry)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read123_SysFullTextPropertyListEntry(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id202_SysServiceContractMessageUsage)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read104_SysServiceContractMessageUsage(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id203_SysServiceContractUsage)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read102_SysServiceContractUsage(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id204_SysEventNotificationEventType)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read98_SysEventNotificationEventType(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id205_SysFullTextStopWord)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read88_SysFullTextStopWord(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id206_SysPartitionSchemeDestination)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read84_SysPartitionSchemeDestination(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id207_Item)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read81_Item(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id208_SysAssemblyReference)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read70_SysAssemblyReference(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id209_SysIndexColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read67_SysIndexColumn(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id210_SysStatisticsColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read64_SysStatisticsColumn(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id211_SysDDLTriggerEvent)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read55_SysDDLTriggerEvent(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id181_SysDMLTriggerEvent)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read52_SysDMLTriggerEvent(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id212_SysAssemblyDDLTriggerEvent)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read49_SysAssemblyDDLTriggerEvent(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id176_SysAssemblyDMLTriggerEvent)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read46_SysAssemblyDMLTriggerEvent(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id183_Item)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read41_Item(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id168_SysForeignKeyConstraintColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read31_SysForeignKeyConstraintColumn(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id162_SysUniqueConstraintColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read27_SysUniqueConstraintColumn(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id152_SysPrimaryKeyConstraintColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read23_SysPrimaryKeyConstraintColumn(isNullable, false)));
                    }
                    if ((((object)(xsiType.Name) == (object)(this.id115_SysFullTextIndexColumn)) 
                                && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(this.Read4_SysFullTextIndexColumn(isNullable, false)));
                    }
                    // This is reached when xsi:type names neither the base type nor any listed
                    // derived type, or when it uses a namespace other than id2_Item.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // Without a usable derived type, the only successful outcome is a nil element read
            // with isNullable true, which yields null.
            if ((isNull == true)) {
                return null;
            }
            // Without xsi:nil, an element that has no xsi:type, or whose xsi:type is the base
            // name, cannot be materialised, because the type is abstract.
            throw this.CreateAbstractTypeException("SysSubEntry", "");
        }
        
        /// <summary>
        /// The base XmlSerializationReader declares this as abstract, so it has to be overridden.
        /// It is left empty, which means no read callbacks are registered for this reader.
        /// </summary>
        protected override void InitCallbacks() {
        }
    }
}
