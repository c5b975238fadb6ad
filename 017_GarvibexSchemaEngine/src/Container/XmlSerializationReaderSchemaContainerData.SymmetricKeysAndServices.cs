/*
 * Reads five kinds of schema element from XML into new objects from the Concrete namespace:
 * symmetric keys, event notifications, service message types, services and service contracts.
 * There is one private reader method per kind, and each is called with the reader on that kind's
 * start element. Every method follows the same path: an optional xsi:type check and nil handling,
 * then rejection of stray attributes, then a loop over child elements. That loop sets each scalar
 * property at most once and fills list properties through nested loops. List items are handed to
 * sibling readers in this partial class, such as Read133_SysEntry for the
 * ReferencedFullTextIndexes list that all five types read. All five methods share the base class's
 * Reader and the name fields it compares against, and on their non-null paths each leaves the
 * reader just past the element it read.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {

        /// <summary>
        /// Builds a SysSymmetricKey from the current element. isNullable lets an element marked
        /// xsi:nil yield null, and checkType turns on the xsi:type test. The nil test runs first
        /// but the null return waits until after the type test, so a nil element that names a
        /// foreign xsi:type still throws.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey Read95_SysSymmetricKey(bool isNullable, bool checkType) {
            // With checkType false, xsiType stays null and the type test below is skipped
            // entirely, so any xsi:type in the input is not examined here.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
                // Passes when no xsi:type is present, or when its name and namespace are the very
                // string instances held in id37_SysSymmetricKey and id2_Item. The test is by
                // reference, so text that is equal but comes from a different string instance
                // would not match. Any other xsi:type, including the name of a derived type,
                // throws.
                if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id37_SysSymmetricKey)) && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            // A nil element yields null without an object being built, and only after the type
            // check above has passed.
            if (isNull) return null;
            // The constructor's values stand for any child the input leaves out. For example, an
            // element holding only Name keeps the defaults for PrincipalID, SymmetricKeyID,
            // KeyLength, KeyAlgorithm and KeyGuid.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
            // Holds one flag per scalar child, at indexes 1 to 6 in the order of the branches
            // below. Once a flag is set, a repeated child of that name falls through to
            // UnknownNode instead of overwriting the first value.
            bool[] paramsRead = new bool[7];
            // Every attribute except namespace declarations goes to UnknownNode with the new
            // object as context, and no attribute is mapped to a property.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // Moves the reader back from the attribute list to the element node, so that
            // IsEmptyElement and ReadStartElement test and consume the element itself.
            Reader.MoveToElement();
            // A self-closing element has no children and no end tag. Skip consumes it and the
            // object returns with its defaults. Calling ReadStartElement and ReadEndElement on it
            // would instead pair with whatever markup follows.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            // Consumes the start tag. MoveToContent then steps over whitespace, comments and
            // processing instructions to the first child or to the end tag.
            Reader.ReadStartElement();
            Reader.MoveToContent();
            // The iteration counter and the ReaderCount snapshot go to CheckReaderCount by
            // reference at the end of each pass. This lets it catch a pass that leaves the reader
            // where it was, instead of the loop spinning forever.
            int whileIterations0 = 0;
            int readerCount0 = ReaderCount;
            // Children are accepted in any order, because every pass tests the current name
            // against all branches. The loop stops at this element's end tag or when input runs
            // out (NodeType None).
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The list child is tested before the scalars and has no paramsRead flag, so
                    // two ReferencedFullTextIndexes children both add their items to the same
                    // list.
                    if (((object)(Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // A list child marked xsi:nil leaves the list exactly as it was; it is
                        // neither cleared nor set to null.
                        if (!ReadNull()) {
                            // This list property is never created by this method. If the
                            // constructor left ReferencedFullTextIndexes null, the test below
                            // skips the whole child and its items are lost.
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
                            if ((a_0_1 == null) || Reader.IsEmptyElement) {
                                // Skip passes over the entire subtree, so an empty list element
                                // and an object without a list both leave the reader at the next
                                // sibling.
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = ReaderCount;
                                // Has the same loop shape as the outer one, bounded by the list
                                // element's end tag. Each SysEntry child becomes one item.
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object)(Reader.LocalName) == (object)(this.id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_1 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Each item is read with nil and type checks turned
                                                // on and appended as returned, in document order.
                                                // For example, three SysEntry children add three
                                                // items after any the constructor already put in the
                                                // list.
                                                a_0_1.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // A child with another name or namespace is passed to
                                            // UnknownNode with no object context and the expected
                                            // name :SysEntry, and nothing is added.
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        // Text or other non-element content between items takes
                                        // the same route and adds nothing.
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the list element's end tag, so the outer loop resumes
                                // at the next child of SysSymmetricKey.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Scalars match only in the id2_Item namespace; a Name child in any other
                        // namespace ends up at UnknownNode below.
                        if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(this.id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ReadElementString returns the text content and moves past the
                            // element. An empty Name gives an empty string, and a Name containing
                            // child elements makes it throw.
                            o.@Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(this.id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // XmlConvert.ToInt32 parses XML integer text, so "42" gives 42. Text
                            // such as "4.2" throws FormatException, and a value outside the Int32
                            // range throws OverflowException; either way the whole read stops.
                            o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(this.id375_SymmetricKeyID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // SymmetricKeyID is parsed the same way, and no check is made that the
                            // number is positive or unique.
                            o.@SymmetricKeyID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)(Reader.LocalName) == (object)(this.id363_KeyLength)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // KeyLength is parsed as a plain Int32, so "256" stores 256; no range
                            // or allowed-size check is applied.
                            o.@KeyLength = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)(Reader.LocalName) == (object)(this.id376_KeyAlgorithm)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // The element text goes through Read94_SymmetricKeyAlgorithm and its
                            // result is stored. The flag is set only after that call returns, so
                            // if it throws the read stops rather than moving on.
                            o.@KeyAlgorithm = this.Read94_SymmetricKeyAlgorithm(Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object)(Reader.LocalName) == (object)(this.id377_KeyGuid)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // XmlConvert.ToGuid parses the text as a Guid and throws
                            // FormatException when it cannot.
                            o.@KeyGuid = System.Xml.XmlConvert.ToGuid(Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else {
                            // Reached for an unrecognised name and also for a recognised scalar
                            // seen a second time. For example, Name "a" followed by Name "b" keeps
                            // "a" and sends the second Name here. The string names the children
                            // this element accepts.
                            UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :PrincipalID, :SymmetricKeyID, :KeyLength, :KeyAlgorithm, :KeyGuid");
                        }
                    }
                }
                else {
                    // Non-element nodes that MoveToContent does not skip, such as stray text
                    // between children, are reported here against the object.
                    UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :PrincipalID, :SymmetricKeyID, :KeyLength, :KeyAlgorithm, :KeyGuid");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes this element's end tag, leaving the reader at the next sibling for the
            // caller.
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a SysEventNotification with the same nil, type and attribute handling as
        /// Read95_SysSymmetricKey. It reads eight scalar children and two list children:
        /// ReferencedFullTextIndexes and EventNotificationEventTypes, whose items come from
        /// Read98_SysEventNotificationEventType.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification Read99_SysEventNotification(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
                // Only an xsi:type naming SysEventNotification in the id2_Item namespace, or no
                // xsi:type at all, gets past this check.
                if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id36_SysEventNotification)) && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
            // EventNotificationEventTypes is created up front when the constructor leaves it null.
            // Every non-null result therefore carries a list, empty if the input has no such
            // child.
            if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(o.@EventNotificationEventTypes)) == null)) {
                o.@EventNotificationEventTypes = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> a_8 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(o.@EventNotificationEventTypes))));
            // Flags 1 to 8 guard the eight scalar children in branch order; the
            // EventNotificationEventTypes branch uses no flag.
            bool[] paramsRead = new bool[10];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // Because the list was created above, a self-closing SysEventNotification element
            // still returns an object with an empty, non-null EventNotificationEventTypes.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // ReferencedFullTextIndexes is handled as in Read95_SysSymmetricKey: items are
                    // appended only when the constructor supplied the list, and otherwise the
                    // child is skipped.
                    if (((object)(Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
                            if ((a_0_1 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations3 = 0;
                                int readerCount3 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object)(Reader.LocalName) == (object)(this.id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_1 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry is read by Read133_SysEntry with nil
                                                // and type checks on and appended in document order.
                                                a_0_1.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // Children with any other name go to UnknownNode with
                                            // the expected name :SysEntry.
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations3, ref readerCount3);
                                }
                                // Closes the ReferencedFullTextIndexes element before control
                                // returns to the outer loop.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(this.id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            o.@Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(this.id106_ObjectID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ObjectID is parsed as an Int32; bad or out-of-range text throws and
                            // stops the read.
                            o.@ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(this.id378_ParentClass)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ParentClass is the element text converted by
                            // Read96_EventNotificationClass. Whatever that call throws propagates
                            // out of this method.
                            o.@ParentClass = this.Read96_EventNotificationClass(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)(Reader.LocalName) == (object)(this.id379_ParentID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ParentID is another Int32 parse. Nothing here ties it to ParentClass
                            // or checks that the two agree.
                            o.@ParentID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)(Reader.LocalName) == (object)(this.id380_ServiceName)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ServiceName is stored as raw text with no parsing, so an empty
                            // element stores an empty string.
                            o.@ServiceName = Reader.ReadElementString();
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object)(Reader.LocalName) == (object)(this.id327_BrokerInstance)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // BrokerInstance is also kept as raw text, unparsed.
                            o.@BrokerInstance = Reader.ReadElementString();
                            paramsRead[6] = true;
                        }
                        else if (!paramsRead[7] && ((object)(Reader.LocalName) == (object)(this.id381_CreatorSid)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // CreatorSid is decoded from the element's base64 content by
                            // ToByteArrayBase64 instead of ReadElementString. The false argument
                            // says the value is not nil. For example, content "AQID" gives the
                            // three bytes 1, 2 and 3.
                            o.@CreatorSid = this.ToByteArrayBase64(false);
                            paramsRead[7] = true;
                        }
                        else if (!paramsRead[8] && ((object)(Reader.LocalName) == (object)(this.id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // PrincipalID uses slot 8 here but a different slot in the other
                            // readers, because slot numbers are local to each method's branch
                            // order.
                            o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[8] = true;
                        }
                        else if (((object)(Reader.LocalName) == (object)(this.id382_EventNotificationEventTypes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            if (!ReadNull()) {
                                // Re-checks for null so the items always have a list to go into.
                                // Unlike ReferencedFullTextIndexes, this child is never skipped
                                // for lack of a list.
                                if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(o.@EventNotificationEventTypes)) == null)) {
                                    o.@EventNotificationEventTypes = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>();
                                }
                                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> a_8_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(o.@EventNotificationEventTypes))));
                                // An empty EventNotificationEventTypes element is consumed whole
                                // and leaves the list as it was, which is empty for a fresh
                                // object.
                                if (Reader.IsEmptyElement) {
                                    Reader.Skip();
                                }
                                else {
                                    Reader.ReadStartElement();
                                    Reader.MoveToContent();
                                    int whileIterations4 = 0;
                                    int readerCount4 = ReaderCount;
                                    // Loops over the list's children until its end tag, with its
                                    // own progress counter separate from the outer loop's.
                                    while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                        if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                            if (((object)(Reader.LocalName) == (object)(this.id204_SysEventNotificationEventType)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                                if ((a_8_1 == null)) {
                                                    Reader.Skip();
                                                }
                                                else {
                                                    // Each SysEventNotificationEventType child is read
                                                    // by Read98_SysEventNotificationEventType with nil
                                                    // and type checks on, and appended in document
                                                    // order.
                                                    a_8_1.Add(this.Read98_SysEventNotificationEventType(true, true));
                                                }
                                            }
                                            else {
                                                // A child with another name is reported with the
                                                // expected name :SysEventNotificationEventType, and
                                                // the list is unchanged.
                                                UnknownNode(null, @":SysEventNotificationEventType");
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysEventNotificationEventType");
                                        }
                                        Reader.MoveToContent();
                                        CheckReaderCount(ref whileIterations4, ref readerCount4);
                                    }
                                    // Consumes the list's end tag so the outer loop sees the next
                                    // child of SysEventNotification.
                                    ReadEndElement();
                                }
                            }
                        }
                        else {
                            // Unknown names and repeated scalars end here. The names in the string
                            // are the ten children this method accepts.
                            UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ObjectID, :ParentClass, :ParentID, :ServiceName, :BrokerInstance, :CreatorSid, :PrincipalID, :EventNotificationEventTypes");
                        }
                    }
                }
                else {
                    UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ObjectID, :ParentClass, :ParentID, :ServiceName, :BrokerInstance, :CreatorSid, :PrincipalID, :EventNotificationEventTypes");
                }
                Reader.MoveToContent();
                // Progress check for the outer loop, which catches a pass that consumed nothing.
                CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the SysEventNotification end tag.
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a SysServiceMessageType. It reads five scalar children (Name, MessageTypeID,
        /// PrincipalID, Validation, XmlCollectionID), each at most once, plus the
        /// ReferencedFullTextIndexes list, handled as in Read95_SysSymmetricKey.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType Read101_SysServiceMessageType(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
                // Accepts no xsi:type, or one naming SysServiceMessageType in the id2_Item
                // namespace; anything else throws before any content is read.
                if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id35_SysServiceMessageType)) && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
            // Slots 1 to 5 match the five scalar branches in order.
            bool[] paramsRead = new bool[6];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // No list is pre-created for this type, so an empty element returns exactly what the
            // constructor produced.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations5 = 0;
            int readerCount5 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The list child is matched before any scalar and is not flagged, so repeats
                    // append.
                    if (((object)(Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
                            // Skips the child when the constructor gave no list or the child is
                            // empty; either way no items are read.
                            if ((a_0_1 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations6 = 0;
                                int readerCount6 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object)(Reader.LocalName) == (object)(this.id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_1 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Items are appended in document order as
                                                // Read133_SysEntry returns them.
                                                a_0_1.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations6, ref readerCount6);
                                }
                                // Ends the list child, with the reader on the next sibling inside
                                // SysServiceMessageType.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(this.id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            o.@Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(this.id259_MessageTypeID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // MessageTypeID is parsed as an Int32, so "7" stores 7 and non-numeric
                            // text throws.
                            o.@MessageTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(this.id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // PrincipalID uses slot 3 in this method's order.
                            o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)(Reader.LocalName) == (object)(this.id383_Validation)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // The text is converted by Read100_ServiceMessageTypeValidation. An
                            // exception from that call leaves this method with the object
                            // unfinished and not returned.
                            o.@Validation = this.Read100_ServiceMessageTypeValidation(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)(Reader.LocalName) == (object)(this.id384_XmlCollectionID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // XmlCollectionID is parsed as an Int32; when the child is absent, the
                            // constructor's value stays.
                            o.@XmlCollectionID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else {
                            // Unknown children and second copies of a scalar are reported against
                            // the object here.
                            UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :MessageTypeID, :PrincipalID, :Validation, :XmlCollectionID");
                        }
                    }
                }
                else {
                    // Non-element content at this level is reported the same way.
                    UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :MessageTypeID, :PrincipalID, :Validation, :XmlCollectionID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations5, ref readerCount5);
            }
            // Consumes the SysServiceMessageType end tag.
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a SysService from four scalar children (Name, ServiceID, PrincipalID,
        /// ServiceQueueID) and two lists: ReferencedFullTextIndexes, and ServiceContractUsages,
        /// whose items come from Read102_SysServiceContractUsage.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysService Read103_SysService(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
                // Accepts no xsi:type, or one naming SysService in the id2_Item namespace; any
                // other throws from CreateUnknownTypeException.
                if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id34_SysService)) && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysService o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysService();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
            // ServiceContractUsages is created when the constructor leaves it null, so every
            // non-null SysService returned here has that list.
            if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(o.@ServiceContractUsages)) == null)) {
                o.@ServiceContractUsages = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> a_6 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(o.@ServiceContractUsages))));
            // Flags 1 to 4 guard the four scalars; the two list branches are unflagged.
            bool[] paramsRead = new bool[6];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing SysService returns with an empty ServiceContractUsages and the
            // constructor's values elsewhere.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations7 = 0;
            int readerCount7 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The same ReferencedFullTextIndexes handling as in the other readers,
                    // including the skip when the constructor gave no list.
                    if (((object)(Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
                            if ((a_0_1 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations8 = 0;
                                int readerCount8 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object)(Reader.LocalName) == (object)(this.id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_1 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry is appended in document order.
                                                a_0_1.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations8, ref readerCount8);
                                }
                                // Closes the ReferencedFullTextIndexes element.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(this.id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            o.@Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(this.id385_ServiceID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ServiceID is parsed as an Int32; for example, "65536" stores 65536.
                            o.@ServiceID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(this.id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)(Reader.LocalName) == (object)(this.id386_ServiceQueueID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ServiceQueueID is an Int32 parse; nothing checks it against any
                            // queue.
                            o.@ServiceQueueID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (((object)(Reader.LocalName) == (object)(this.id387_ServiceContractUsages)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            if (!ReadNull()) {
                                // Guarantees a list before items are added, so this child is never
                                // skipped for lack of one.
                                if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(o.@ServiceContractUsages)) == null)) {
                                    o.@ServiceContractUsages = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>();
                                }
                                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> a_6_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(o.@ServiceContractUsages))));
                                // An empty ServiceContractUsages element leaves the list
                                // unchanged.
                                if (Reader.IsEmptyElement) {
                                    Reader.Skip();
                                }
                                else {
                                    Reader.ReadStartElement();
                                    Reader.MoveToContent();
                                    int whileIterations9 = 0;
                                    int readerCount9 = ReaderCount;
                                    while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                        if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                            if (((object)(Reader.LocalName) == (object)(this.id203_SysServiceContractUsage)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                                if ((a_6_1 == null)) {
                                                    Reader.Skip();
                                                }
                                                else {
                                                    // Each SysServiceContractUsage child is read by
                                                    // Read102_SysServiceContractUsage with nil and type
                                                    // checks on and appended as returned.
                                                    a_6_1.Add(this.Read102_SysServiceContractUsage(true, true));
                                                }
                                            }
                                            else {
                                                // Children with other names are reported with the
                                                // expected name :SysServiceContractUsage and add
                                                // nothing.
                                                UnknownNode(null, @":SysServiceContractUsage");
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysServiceContractUsage");
                                        }
                                        Reader.MoveToContent();
                                        CheckReaderCount(ref whileIterations9, ref readerCount9);
                                    }
                                    // Consumes the usages element's end tag.
                                    ReadEndElement();
                                }
                            }
                        }
                        else {
                            // The string lists the six children SysService accepts. Repeats of
                            // Name, ServiceID, PrincipalID or ServiceQueueID are reported here
                            // too.
                            UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ServiceID, :PrincipalID, :ServiceQueueID, :ServiceContractUsages");
                        }
                    }
                }
                else {
                    UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ServiceID, :PrincipalID, :ServiceQueueID, :ServiceContractUsages");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations7, ref readerCount7);
            }
            // Consumes the SysService end tag.
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a SysServiceContract from three scalar children (Name, ServiceContractID,
        /// PrincipalID) and two lists: ReferencedFullTextIndexes, and ServiceContractMessageUsages,
        /// whose items come from Read104_SysServiceContractMessageUsage.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract Read105_SysServiceContract(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
                // Accepts no xsi:type, or one naming SysServiceContract in the id2_Item namespace.
                if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id33_SysServiceContract)) && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
            // ServiceContractMessageUsages is pre-created when null, so an element with no usages
            // returns an empty list rather than null.
            if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(o.@ServiceContractMessageUsages)) == null)) {
                o.@ServiceContractMessageUsages = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> a_4 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(o.@ServiceContractMessageUsages))));
            // Slots 1 to 3 guard Name, ServiceContractID and PrincipalID.
            bool[] paramsRead = new bool[5];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing element returns at once with the pre-created empty usages list.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations10 = 0;
            int readerCount10 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The ReferencedFullTextIndexes child, read into the constructor's list if
                    // there is one.
                    if (((object)(Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes))));
                            // With no list or an empty element, the subtree is skipped unread.
                            if ((a_0_1 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations11 = 0;
                                int readerCount11 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if (((object)(Reader.LocalName) == (object)(this.id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_1 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry child is appended in document order.
                                                a_0_1.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, @":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations11, ref readerCount11);
                                }
                                // Closes the ReferencedFullTextIndexes element.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(this.id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            o.@Name = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(this.id262_ServiceContractID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // ServiceContractID is parsed as an Int32; text that is not an integer
                            // throws FormatException.
                            o.@ServiceContractID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(this.id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            // PrincipalID is parsed the same way and guarded by slot 3.
                            o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (((object)(Reader.LocalName) == (object)(this.id388_ServiceContractMessageUsages)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                            if (!ReadNull()) {
                                // Ensures a list exists before items are read into it.
                                if ((((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(o.@ServiceContractMessageUsages)) == null)) {
                                    o.@ServiceContractMessageUsages = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>();
                                }
                                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> a_4_1 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(o.@ServiceContractMessageUsages))));
                                // An empty usages element leaves the list as it was.
                                if (Reader.IsEmptyElement) {
                                    Reader.Skip();
                                }
                                else {
                                    Reader.ReadStartElement();
                                    Reader.MoveToContent();
                                    int whileIterations12 = 0;
                                    int readerCount12 = ReaderCount;
                                    while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                        if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                            if (((object)(Reader.LocalName) == (object)(this.id202_SysServiceContractMessageUsage)) && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                                if ((a_4_1 == null)) {
                                                    Reader.Skip();
                                                }
                                                else {
                                                    // Each SysServiceContractMessageUsage child is read
                                                    // by Read104_SysServiceContractMessageUsage with nil
                                                    // and type checks on, and appended in document
                                                    // order.
                                                    a_4_1.Add(this.Read104_SysServiceContractMessageUsage(true, true));
                                                }
                                            }
                                            else {
                                                // Children with any other name are reported with the
                                                // expected name :SysServiceContractMessageUsage.
                                                UnknownNode(null, @":SysServiceContractMessageUsage");
                                            }
                                        }
                                        else {
                                            UnknownNode(null, @":SysServiceContractMessageUsage");
                                        }
                                        Reader.MoveToContent();
                                        CheckReaderCount(ref whileIterations12, ref readerCount12);
                                    }
                                    // Consumes the usages element's end tag.
                                    ReadEndElement();
                                }
                            }
                        }
                        else {
                            // The string lists the five children SysServiceContract accepts.
                            // Unknown names and repeated scalars land here.
                            UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ServiceContractID, :PrincipalID, :ServiceContractMessageUsages");
                        }
                    }
                }
                else {
                    UnknownNode((object)(o), @":ReferencedFullTextIndexes, :Name, :ServiceContractID, :PrincipalID, :ServiceContractMessageUsages");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations10, ref readerCount10);
            }
            // Consumes the SysServiceContract end tag and leaves the reader at the next sibling
            // for the caller.
            ReadEndElement();
            return o;
        }
    }
}
