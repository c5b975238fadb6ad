/*
 * Turns XML elements into SysAssembly, SysAssemblyFile, SysBrokerPriority, SysRoute and
 * SysRemoteServiceBinding objects, with one private reader method per type built on the
 * XmlSerializationReader base and its shared Reader cursor. Every method follows the same path: an
 * optional xsi:type check, xsi:nil handling, reporting of unmapped attributes, then a loop over
 * child elements. The loop matches each child by local name and the id2_Item namespace and fills
 * the matching property. Scalar children are taken once each, tracked in a paramsRead array. The
 * ReferencedFullTextIndexes and AssemblyReferences collections are read by nested loops that hand
 * each item to Read133_SysEntry or Read70_SysAssemblyReference. Each method expects the reader on
 * its element's start tag and normally leaves it past the matching end tag.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Garvibex.SchemaEngine.SchemaElements;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysAssembly element. isNullable lets an xsi:nil element come back as null.
        /// checkType makes the method read xsi:type and reject any type other than id51_SysAssembly
        /// in id2_Item. Child elements may come in any order: eight scalar ones fill Name,
        /// PrincipalID, AssemblyID, ClrName, PermissionSet, IsVisible, Content and IsUserDefined,
        /// and two list elements feed ReferencedFullTextIndexes and AssemblyReferences.
        /// </summary>
        private SysAssembly Read71_SysAssembly(bool isNullable, bool checkType) {
            // The xsi:type attribute is read only when the caller asks for type checking;
            // otherwise xsiType stays null and the check below is skipped.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // ReadNull looks for xsi:nil="true" and consumes such an element. The method then
                // returns null after the type check, so a nil element never yields an empty
                // object.
                isNull = this.ReadNull();
            }
            // An element without xsi:type passes even when checkType is true; only a type that is
            // present with a different name or namespace throws.
            if ((checkType && (xsiType != null))) {
                if (((xsiType.Name != this.id51_SysAssembly) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    // Both local name and namespace are compared, so the right name in another
                    // namespace also throws.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            // The object is created before any content is read, so every property the XML leaves
            // out keeps the value the SysAssembly constructor gives it.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly();
            // The property is cast through object to List<SysEntry>; if it held another list type,
            // this cast would throw InvalidCastException before any child is read.
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_10_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
            // AssemblyReferences is made non-null up front, so even an empty <SysAssembly/>
            // returns an object with an empty list rather than null.
            if ((o.AssemblyReferences == null)) {
                o.AssemblyReferences = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> a_10_1 = o.AssemblyReferences;
            // paramsRead[i] turns true once the scalar child guarded by index i has been taken. A
            // second element of the same name then fails its check and falls through to
            // UnknownNode instead of overwriting the first value.
            bool[] paramsRead = new bool[10];
            // No attribute maps to a property; every attribute other than an xmlns declaration is
            // handed to UnknownNode together with the half-built object.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // After the attribute walk the reader sits on the last attribute. It must return to
            // the element node before IsEmptyElement and ReadStartElement can act on the element
            // itself.
            this.Reader.MoveToElement();
            // A self-closing element has no children and no end tag to read. Skip consumes it, and
            // the object goes back with constructor defaults plus the prepared AssemblyReferences
            // list.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // Consumes the start tag. MoveToContent then passes over whitespace, comments and
            // processing instructions, so the loop starts on the first child element or the end
            // tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // These two counters feed CheckReaderCount at the bottom of each pass, which uses the
            // base class's ReaderCount to detect a loop body that stops advancing the reader.
            int whileIterations10 = 0;
            int readerCount10 = this.ReaderCount;
            // The loop ends at the parent's end tag or at end of input (NodeType None). Text
            // directly inside the element is not an Element node, so it goes to UnknownNode in the
            // outer else.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // ReferencedFullTextIndexes has no paramsRead flag, so the element may appear
                    // more than once; each occurrence appends its SysEntry children to the same
                    // list.
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // ReadNull consumes a nil collection element and leaves the list as it
                        // was; only a non-nil element is opened.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_12_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
                            // When the property is null there is nowhere to store items, so the
                            // whole element is skipped. An empty element is skipped because it has
                            // nothing to read.
                            if (((a_12_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                // Skip consumes the element and all its children, so any SysEntry
                                // items inside it are dropped.
                                this.Reader.Skip();
                            }
                            else {
                                // For example,
                                // <ReferencedFullTextIndexes><SysEntry/><SysEntry/></ReferencedFullTextIndexes>
                                // runs this inner loop twice and appends two items, then
                                // ReadEndElement consumes the closing tag.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations12 = 0;
                                int readerCount12 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Each item must be named by id4_SysEntry in id2_Item; any
                                        // other child element or stray text is passed to
                                        // UnknownNode with ":SysEntry" as the expected name.
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_12_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Read133_SysEntry is called with both flags true,
                                                // so an item may be xsi:nil and may carry xsi:type.
                                                // Whatever it returns is appended in document order.
                                                a_12_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    // MoveToContent passes over non-content nodes between items,
                                    // so the loop condition sees the next element or the end tag.
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations12, ref readerCount12);
                                }
                                // Closes the collection element so the outer loop resumes at the
                                // next sibling.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // ReadElementString returns the element text and moves past its end tag;
                        // an empty <Name/> yields an empty string.
                        o.@Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id119_PrincipalID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // XmlConvert.ToInt32 parses xsd:int text: "42" gives 42. Text outside the
                        // Int32 range, such as "2147483648", throws OverflowException, and
                        // non-numeric text throws FormatException.
                        o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((this.Reader.LocalName == this.id172_AssemblyID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // AssemblyID is parsed like PrincipalID, as a 32-bit signed integer.
                        o.@AssemblyID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((this.Reader.LocalName == this.id315_ClrName) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // ClrName is stored as the raw element text.
                        o.@ClrName = Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((this.Reader.LocalName == this.id316_PermissionSet) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // The raw element text is handed to Read69_AssemblyPermissionSet, which
                        // produces the PermissionSet value from it.
                        o.@PermissionSet = Read69_AssemblyPermissionSet(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((this.Reader.LocalName == this.id317_IsVisible) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0": "1" sets
                        // IsVisible to true, while text such as "yes" throws FormatException.
                        o.@IsVisible = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((this.Reader.LocalName == this.id318_Content) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // ToByteArrayBase64 reads the element content as base64; for example,
                        // "AQID" becomes the three bytes 1, 2 and 3.
                        o.@Content = ((byte[])(ToByteArrayBase64(false)));
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((this.Reader.LocalName == this.id319_IsUserDefined) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // IsUserDefined is parsed the same way as IsVisible.
                        o.@IsUserDefined = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((this.Reader.LocalName == this.id320_AssemblyReferences) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            // The list is recreated here if it is null at this point, so the items
                            // read below always have a list to go into.
                            if ((o.AssemblyReferences == null)) {
                                o.AssemblyReferences = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>();
                            }
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> a_53_0 = o.AssemblyReferences;
                            // An empty <AssemblyReferences/> adds nothing and leaves the list as
                            // it stands.
                            if (this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations53 = 0;
                                int readerCount53 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Items must be named by id208_SysAssemblyReference in
                                        // id2_Item; other children go to UnknownNode with
                                        // ":SysAssemblyReference" as the expected name.
                                        if (((this.Reader.LocalName == this.id208_SysAssemblyReference) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_53_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each item is read by Read70_SysAssemblyReference
                                                // with nil and xsi:type allowed, and appended in
                                                // document order.
                                                a_53_0.Add(this.Read70_SysAssemblyReference(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysAssemblyReference");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysAssemblyReference");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations53, ref readerCount53);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Reached for an unmatched name or namespace and for a repeated scalar.
                        // The string lists every expected child name for the UnknownNode report.
                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :PrincipalID, :AssemblyID" +
                                ", :ClrName, :PermissionSet, :IsVisible, :Content, :IsUserDefi" +
                                "ned, :AssemblyReferences");
                    }
                }
                else {
                    // Non-element content directly under the element, such as text or CDATA, is
                    // reported here with the same expected-name list.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :PrincipalID, :AssemblyID" +
                            ", :ClrName, :PermissionSet, :IsVisible, :Content, :IsUserDefi" +
                            "ned, :AssemblyReferences");
                }
                // Moves over whitespace and comments before the next pass; CheckReaderCount then
                // checks that the reader advanced.
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations10, ref readerCount10);
            }
            // Consumes the element's end tag; the caller continues at the following sibling.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysAssemblyFile element with the same steps as Read71_SysAssembly, accepting
        /// only id50_SysAssemblyFile as xsi:type. Children may come in any order: four scalars fill
        /// AssemblyID, Name, FileID and Content, and ReferencedFullTextIndexes gathers SysEntry
        /// items.
        /// </summary>
        private SysAssemblyFile Read72_SysAssemblyFile(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // With isNullable false, ReadNull is not consulted, so an xsi:nil marker does not
                // make this method return null.
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if (((xsiType.Name != this.id50_SysAssemblyFile) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    // An xsi:type whose name differs from id50_SysAssemblyFile, or whose namespace
                    // is not id2_Item, throws here before any object is built.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            // Properties absent from the XML keep the constructor's values; unlike SysAssembly,
            // there is no second list to prepare.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_14_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
            // Indexes 1 to 4 of this array guard AssemblyID, Name, FileID and Content, in the
            // order the branches below test them.
            bool[] paramsRead = new bool[5];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty <SysAssemblyFile/> returns right after Skip, leaving
            // ReferencedFullTextIndexes untouched.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations14 = 0;
            int readerCount14 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // Collection handling matches Read71_SysAssembly: ReadNull consumes a nil
                        // element, a null list or an empty element is skipped, and otherwise each
                        // SysEntry child is appended.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_16_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
                            if (((a_16_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations16 = 0;
                                int readerCount16 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_16_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Items keep document order; repeating the whole
                                                // ReferencedFullTextIndexes element appends more
                                                // items to the same list.
                                                a_16_0.Add(this.Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations16, ref readerCount16);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id172_AssemblyID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // "7" becomes 7; non-integer text throws FormatException from XmlConvert,
                        // and the exception propagates out of this method.
                        o.@AssemblyID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((this.Reader.LocalName == this.id321_FileID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // FileID is parsed the same way as AssemblyID, as a 32-bit signed integer.
                        o.@FileID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((this.Reader.LocalName == this.id318_Content) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // Content is base64 text decoded to bytes, using the same call as
                        // SysAssembly's Content.
                        o.@Content = ((byte[])(ToByteArrayBase64(false)));
                        paramsRead[4] = true;
                    }
                    else {
                        // A second AssemblyID, Name, FileID or Content lands here because its flag
                        // is already set, as does an element from any namespace other than
                        // id2_Item.
                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :AssemblyID, :Name, :FileID, :Content");
                    }
                }
                else {
                    // Non-element content between children, such as text, is reported with the
                    // same name list.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :AssemblyID, :Name, :FileID, :Content");
                }
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations14, ref readerCount14);
            }
            // Consumes the SysAssemblyFile end tag and returns the filled object.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysBrokerPriority element in the same sequence as the readers above, with
        /// id49_SysBrokerPriority as the only accepted xsi:type. Six scalar children fill
        /// PriorityID, Name, ServiceContractID, LocalServiceID, RemoteServiceName and Priority,
        /// alongside the ReferencedFullTextIndexes collection.
        /// </summary>
        private SysBrokerPriority Read73_SysBrokerPriority(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if (((xsiType.Name != this.id49_SysBrokerPriority) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    // The exception from CreateUnknownTypeException is thrown before any object
                    // exists, so a wrong type never yields a partial result.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_17_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
            // Indexes 1 to 6 guard the six scalar children, in the order the branches test them.
            bool[] paramsRead = new bool[7];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(Reader.Name)) {
                    // Every attribute other than an xmlns declaration is reported; none of them
                    // sets a property.
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty element gives an object whose fields all keep their constructor defaults.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations17 = 0;
            int readerCount17 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // Nil, null-list and empty cases are handled as in Read71_SysAssembly
                        // before the item loop runs.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_19_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
                            if (((a_19_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations19 = 0;
                                int readerCount19 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_19_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry child is read with nil and xsi:type
                                                // allowed, and appended in order.
                                                a_19_0.Add(this.Read133_SysEntry(true, true));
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
                                    // The inner loop is guarded separately, with its own pair of
                                    // counters.
                                    CheckReaderCount(ref whileIterations19, ref readerCount19);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id322_PriorityID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // PriorityID, ServiceContractID and LocalServiceID are all parsed as Int32
                        // by XmlConvert.
                        o.@PriorityID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((this.Reader.LocalName == this.id262_ServiceContractID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@ServiceContractID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((this.Reader.LocalName == this.id323_LocalServiceID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@LocalServiceID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((this.Reader.LocalName == this.id324_RemoteServiceName) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // RemoteServiceName is taken as the raw element text.
                        o.@RemoteServiceName = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((this.Reader.LocalName == this.id325_Priority) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // Priority is an unsigned byte: "5" gives 5, while "256" or "-1" throws
                        // OverflowException because a byte holds only 0 to 255.
                        o.@Priority = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else {
                        // Unmatched or repeated children are reported with the list of the seven
                        // names this type accepts.
                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :PriorityID, :Name, :ServiceContr" +
                                "actID, :LocalServiceID, :RemoteServiceName, :Priority");
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :PriorityID, :Name, :ServiceContr" +
                            "actID, :LocalServiceID, :RemoteServiceName, :Priority");
                }
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations17, ref readerCount17);
            }
            // Consumes the SysBrokerPriority end tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysRoute element in the same way, accepting only id48_SysRoute as xsi:type.
        /// Eight scalar children fill Name, RouteID, PrincipalID, RemoteServiceName,
        /// BrokerInstance, Lifetime, Address and MirrorAddress, and ReferencedFullTextIndexes
        /// collects SysEntry items.
        /// </summary>
        private SysRoute Read74_SysRoute(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if (((xsiType.Name != this.id48_SysRoute) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_22_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
            // Indexes 1 to 8 match the eight scalar branches, in order.
            bool[] paramsRead = new bool[9];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty <SysRoute/> goes straight to return, so Lifetime and the other properties
            // keep their constructor values.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations22 = 0;
            int readerCount22 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // Collection handling is the same as in the other readers: nil is
                        // consumed, a null list or an empty element is skipped, and otherwise
                        // items are appended.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_24_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
                            if (((a_24_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations24 = 0;
                                int readerCount24 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_24_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Items are appended in document order.
                                                a_24_0.Add(this.Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations24, ref readerCount24);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id326_RouteID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // RouteID and PrincipalID parse as Int32; out-of-range text throws
                        // OverflowException.
                        o.@RouteID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((this.Reader.LocalName == this.id119_PrincipalID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((this.Reader.LocalName == this.id324_RemoteServiceName) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@RemoteServiceName = Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((this.Reader.LocalName == this.id327_BrokerInstance) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // BrokerInstance is stored as plain text, not parsed into another type.
                        o.@BrokerInstance = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((this.Reader.LocalName == this.id328_Lifetime) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // The base class's ToDateTime parses the text as an XML Schema dateTime;
                        // text it cannot parse throws, and the exception leaves the method.
                        o.@Lifetime = ToDateTime(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((this.Reader.LocalName == this.id329_Address) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // Address and MirrorAddress are both kept as raw strings; an empty element
                        // gives an empty string.
                        o.@Address = Reader.ReadElementString();
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((this.Reader.LocalName == this.id330_MirrorAddress) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@MirrorAddress = Reader.ReadElementString();
                        paramsRead[8] = true;
                    }
                    else {
                        // Repeats of any scalar, and names outside this list, go to UnknownNode.
                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :RouteID, :PrincipalID, :Remo" +
                                "teServiceName, :BrokerInstance, :Lifetime, :Address, :Mirror" +
                                "Address");
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :RouteID, :PrincipalID, :Remo" +
                            "teServiceName, :BrokerInstance, :Lifetime, :Address, :Mirror" +
                            "Address");
                }
                // This outer loop's counters are separate from those of the nested collection
                // loop.
                this.Reader.MoveToContent();
                CheckReaderCount(ref whileIterations22, ref readerCount22);
            }
            // Consumes the SysRoute end tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysRemoteServiceBinding element in the same way, accepting only
        /// id47_SysRemoteServiceBinding as xsi:type. Six scalar children fill Name,
        /// RemoteServiceBindingID, PrincipalID, RemoteServiceName, RemotePrincipalID and
        /// IsAnonymousOn, plus the ReferencedFullTextIndexes collection.
        /// </summary>
        private SysRemoteServiceBinding Read75_SysRemoteServiceBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if (((xsiType.Name != this.id47_SysRemoteServiceBinding) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_24_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
            // Indexes 1 to 6 guard the six scalar branches.
            bool[] paramsRead = new bool[7];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty element returns the new object as its constructor built it.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations24 = 0;
            int readerCount24 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // Nil, null-list and empty collection elements are handled as in the other
                        // readers.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_26_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((object)(o.@ReferencedFullTextIndexes)));
                            if (((a_26_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations26 = 0;
                                int readerCount26 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_26_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry item is appended in document order.
                                                a_26_0.Add(this.Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations26, ref readerCount26);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id5_Name) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id331_RemoteServiceBindingID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // RemoteServiceBindingID, PrincipalID and RemotePrincipalID are parsed as
                        // 32-bit signed integers, so "-1" is accepted and gives -1.
                        o.@RemoteServiceBindingID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((this.Reader.LocalName == this.id119_PrincipalID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((this.Reader.LocalName == this.id324_RemoteServiceName) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@RemoteServiceName = Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((this.Reader.LocalName == this.id332_RemotePrincipalID) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        o.@RemotePrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((this.Reader.LocalName == this.id333_IsAnonymousOn) 
                                && (this.Reader.NamespaceURI == this.id2_Item)))) {
                        // IsAnonymousOn takes "true", "false", "1" or "0"; any other text throws
                        // FormatException.
                        o.@IsAnonymousOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else {
                        // Unmatched and repeated children are reported with the seven accepted
                        // names.
                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :RemoteServiceBindingID, :P" +
                                "rincipalID, :RemoteServiceName, :RemotePrincipalID, :IsAnonymo" +
                                "usOn");
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :RemoteServiceBindingID, :P" +
                            "rincipalID, :RemoteServiceName, :RemotePrincipalID, :IsAnonymo" +
                            "usOn");
                }
                this.Reader.MoveToContent();
                // These counters are locals of this method alone, separate from the same-named
                // counters inside Read74_SysRoute.
                CheckReaderCount(ref whileIterations24, ref readerCount24);
            }
            // Consumes the end tag and returns the binding.
            ReadEndElement();
            return o;
        }
    }
}
