/*
 * Rebuilds four schema objects from XML: a column dependency, a database entry, a database
 * property set and a full-text property list. Each reader method first checks an optional xsi:type
 * and xsi:nil. It then creates the object with its parameterless constructor, reports stray
 * attributes, walks the child elements in any order and fills the matching members, converting
 * text with XmlConvert. Every object's ReferencedFullTextIndexes list is filled through
 * Read133_SysEntry, and the property list also fills its entries through
 * Read123_SysFullTextPropertyListEntry. All methods share the base reader's cursor, so each must
 * leave it just past its own end tag for the caller's loop to carry on.
 */
namespace Garvibex.SchemaEngine.Container {
    #pragma warning disable 1591

    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysExecutableColumnDependency element, starting with the reader on its start
        /// tag and ending just past its end tag. It fills three int IDs and the
        /// ReferencedFullTextIndexes list. isNullable allows an xsi:nil element to yield null, and
        /// checkType turns on the xsi:type check.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency Read118_SysExecutableColumnDependency(bool isNullable, bool checkType) {
            // The xsi:type attribute is read only when checkType is set. Otherwise xsiType stays
            // null and no type check happens below.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // ReadNull is asked only for nullable callers. When the element is nil the result is
            // null, but only after the type check below has run.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // A missing xsi:type is accepted as this type, so plain elements without type
            // annotations read fine.
            if (((object)(xsiType)) == null) {
            }
            else {
                // Names are compared by reference, not by content. This relies on the id strings
                // and the reader's names being the same instances. A type name or namespace that
                // differs, even one naming another schema class, throws rather than being read as
                // this type.
                if (((object)(xsiType.Name) != (object)(id23_SysExecutableColumnDependency)) || ((object)(xsiType.Namespace) != (object)(id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            }
            // A nil element returns null here, before any object is created or any child is
            // consumed.
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            // One flag per member slot, so each scalar child is taken at most once. Slot 0 belongs
            // to the list element and is never set, so repeated list elements all append into the
            // same list. A second ReferencingID would fail its flag test and go to UnknownNode.
            bool[] paramsRead = new bool[4];
            // Attributes carry no data for this type. Namespace declarations are let through, and
            // any other attribute is handed to UnknownNode with the object.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            // Returns the cursor from the last attribute to the element itself, so the
            // empty-element test and ReadStartElement see the element node.
            Reader.MoveToElement();
            // An empty element such as <X/> has no end tag to read. Skip moves past it, and the
            // object returns with constructor defaults.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            // Consumes the start tag. MoveToContent then skips whitespace, comments and processing
            // instructions, so the loop starts on a real child or on the end tag.
            Reader.ReadStartElement();
            Reader.MoveToContent();
            // The iteration counter and ReaderCount snapshot feed CheckReaderCount at the bottom
            // of the loop. This lets the base class detect a pass that does not move the reader
            // forward.
            int whileIterations0 = 0;
            int readerCount0 = ReaderCount;
            // Runs until this element's end tag or the end of input. Children may come in any
            // order, and each pass handles exactly one node.
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // The list element is matched first and without a paramsRead guard. For
                    // example, two ReferencedFullTextIndexes elements holding 2 and 3 SysEntry
                    // items leave 5 items in the list.
                    if (((object)(Reader.LocalName) == (object)(id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // An xsi:nil list element is consumed by ReadNull and leaves the list as
                        // the constructor set it.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
                            // This method does not create the list. If the property is null, the
                            // whole element and its items are skipped and nothing is read. An
                            // empty <ReferencedFullTextIndexes/> is also skipped, so the list
                            // keeps its existing content.
                            if ((a_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = ReaderCount;
                                // Reads the list's children until the list's own end tag. It has
                                // its own counter pair, so the guard tracks this loop apart from
                                // the outer one.
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Only SysEntry elements in the shared namespace become
                                        // items. Each is read by Read133_SysEntry with nil and
                                        // type checks turned on, so a nil item appends a null
                                        // entry.
                                        if (((object)(Reader.LocalName) == (object)(id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                                            if ((object)(a_0) == null) Reader.Skip();
                                            else a_0.Add(Read133_SysEntry(true, true));
                                        }
                                        else {
                                            // Any other element inside the list goes to
                                            // UnknownNode with no owning object, naming SysEntry
                                            // as the expected child.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        // Text or other non-element nodes inside the list are
                                        // reported the same way as stray elements.
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    // Moves past whitespace left after the item so the loop test
                                    // sees the next item or the list's end tag.
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the list's end tag, putting the cursor back among the
                                // object's other children.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(id411_ReferencingID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // ReadElementString returns the element's text and moves past it.
                        // XmlConvert.ToInt32 throws on text that is not an integer, such as "abc",
                        // or that is outside the int range, and that ends the read.
                        o.@ReferencingID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(id412_ReferencedID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Same pattern as ReferencingID: the first ReferencedID wins and
                        // non-integer text throws.
                        o.@ReferencedID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(id170_ReferencedColumnID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Sets the third int ID once. An empty <ReferencedColumnID/> gives an
                        // empty string, which ToInt32 rejects.
                        o.@ReferencedColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else {
                        // Unmatched elements, and repeats of members already read, go to
                        // UnknownNode with the object and the list of expected names.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID, :ReferencedColumnID");
                    }
                }
                else {
                    // Non-element nodes at this level, such as stray text, are reported the same
                    // way.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID, :ReferencedColumnID");
                }
                Reader.MoveToContent();
                // Called once per pass after MoveToContent, so the guard compares reader positions
                // between consecutive passes.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes this element's end tag so the caller resumes on the next sibling.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysDatabaseEntry element: a Name string, an int DatabaseID and the
        /// ReferencedFullTextIndexes list. It follows the same cursor contract and nil and type
        /// rules as the column dependency reader.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry Read120_SysDatabaseEntry(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (((object)(xsiType)) == null) {
            }
            else {
                // A wrong xsi:type, including one naming the database property type, throws here
                // instead of reading the element as this type.
                if (((object)(xsiType.Name) != (object)(id22_SysDatabaseEntry)) || ((object)(xsiType.Namespace) != (object)(id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            // Three slots: 0 for the unguarded list, 1 for Name and 2 for DatabaseID.
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            Reader.MoveToElement();
            // An empty element returns an entry with constructor defaults for Name and DatabaseID.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (((object)(Reader.LocalName) == (object)(id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // A nil list element is consumed without touching the list.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
                            // As in the other readers, a null list property causes the whole list
                            // element to be skipped rather than created.
                            if ((a_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Each SysEntry child is read with nil and type checks and
                                        // appended in document order.
                                        if (((object)(Reader.LocalName) == (object)(id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                                            if ((object)(a_0) == null) Reader.Skip();
                                            else a_0.Add(Read133_SysEntry(true, true));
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
                    else if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(id413_DatabaseID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // DatabaseID here is parsed as a 32-bit int, unlike the 16-bit DatabaseID
                        // in the property reader below.
                        o.@DatabaseID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else {
                        // Unknown or repeated children are reported with the expected names Name,
                        // DatabaseID and the list.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :DatabaseID");
                    }
                }
                else {
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :DatabaseID");
                }
                Reader.MoveToContent();
                // The reader-advance guard runs once per outer pass, as in the other readers.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the end tag of the database entry element.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysDatabaseProperty element: the database ID and name, three byte-coded
        /// settings, twenty-three boolean flags and the ReferencedFullTextIndexes list. Every
        /// scalar child is read at most once, in any order. Missing children keep their constructor
        /// defaults.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty Read121_SysDatabaseProperty(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (((object)(xsiType)) == null) {
            }
            else {
                // The expected xsi:type name for this method is id21_SysDatabaseProperty in the
                // shared namespace. Any other name throws.
                if (((object)(xsiType.Name) != (object)(id21_SysDatabaseProperty)) || ((object)(xsiType.Namespace) != (object)(id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            // Twenty-nine slots, one per member in the order of the branches below. Slot 0 stays
            // unused because the list element has no once-only guard.
            bool[] paramsRead = new bool[29];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            Reader.MoveToElement();
            // An empty property element returns all settings at their defaults. No flag is read
            // from it.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (((object)(Reader.LocalName) == (object)(id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
                            // A null list property makes the reader skip the list element, so none
                            // of its SysEntry items are kept.
                            if ((a_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Items are read one by one through Read133_SysEntry and
                                        // appended, keeping document order.
                                        if (((object)(Reader.LocalName) == (object)(id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                                            if ((object)(a_0) == null) Reader.Skip();
                                            else a_0.Add(Read133_SysEntry(true, true));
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
                    else if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(id413_DatabaseID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // DatabaseID is parsed as a 16-bit value here. A value of 40000 overflows
                        // ToInt16 and throws, although the same number is accepted by the 32-bit
                        // DatabaseID of the database entry reader.
                        o.@DatabaseID = System.Xml.XmlConvert.ToInt16(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(id11_DatabaseName)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // DatabaseName is stored as raw element text, and an empty element gives
                        // an empty string.
                        o.@DatabaseName = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(id414_SnapshotIsolationState)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Byte-coded settings accept 0 through 255. Text such as "256" or "-1"
                        // makes XmlConvert.ToByte throw.
                        o.@SnapshotIsolationState = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object)(Reader.LocalName) == (object)(id415_IsReadCommittedSnapshotOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0" after trimming
                        // whitespace. Other spellings, such as "True" or "yes", throw.
                        o.@IsReadCommittedSnapshotOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object)(Reader.LocalName) == (object)(id416_RecoveryModel)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // RecoveryModel uses the same byte rule: any number outside 0 through 255
                        // throws.
                        o.@RecoveryModel = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && ((object)(Reader.LocalName) == (object)(id417_PageVerifyOption)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // PageVerifyOption is the third byte-coded setting, with the same range
                        // rule.
                        o.@PageVerifyOption = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (!paramsRead[7] && ((object)(Reader.LocalName) == (object)(id418_IsAutoCloseOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // From here on, each branch reads one boolean flag under its own
                        // paramsRead slot, so a flag given twice keeps its first value and reports
                        // the second.
                        o.@IsAutoCloseOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[8] && ((object)(Reader.LocalName) == (object)(id419_IsAutoShrinkOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAutoShrinkOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (!paramsRead[9] && ((object)(Reader.LocalName) == (object)(id420_IsAutoCreateStatsOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAutoCreateStatsOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (!paramsRead[10] && ((object)(Reader.LocalName) == (object)(id421_IsAutoUpdateStatsOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAutoUpdateStatsOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (!paramsRead[11] && ((object)(Reader.LocalName) == (object)(id422_IsAutoUpdateStatsAsyncOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAutoUpdateStatsAsyncOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (!paramsRead[12] && ((object)(Reader.LocalName) == (object)(id423_IsAnsiNullDefaultOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAnsiNullDefaultOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (!paramsRead[13] && ((object)(Reader.LocalName) == (object)(id424_IsAnsiNullsOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Booleans are strict here too: a value of "TRUE" throws, because
                        // XmlConvert matches only the lower-case forms and the digits.
                        o.@IsAnsiNullsOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if (!paramsRead[14] && ((object)(Reader.LocalName) == (object)(id425_IsAnsiPaddingOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAnsiPaddingOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else if (!paramsRead[15] && ((object)(Reader.LocalName) == (object)(id426_IsAnsiWarningsOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsAnsiWarningsOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[15] = true;
                    }
                    else if (!paramsRead[16] && ((object)(Reader.LocalName) == (object)(id427_IsArithabortOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsArithabortOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[16] = true;
                    }
                    else if (!paramsRead[17] && ((object)(Reader.LocalName) == (object)(id428_IsConcatNullYieldsNullOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsConcatNullYieldsNullOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[17] = true;
                    }
                    else if (!paramsRead[18] && ((object)(Reader.LocalName) == (object)(id429_IsNumericRoundabortOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsNumericRoundabortOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[18] = true;
                    }
                    else if (!paramsRead[19] && ((object)(Reader.LocalName) == (object)(id430_IsQuotedIdentifierOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsQuotedIdentifierOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[19] = true;
                    }
                    else if (!paramsRead[20] && ((object)(Reader.LocalName) == (object)(id431_IsRecursiveTriggersOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsRecursiveTriggersOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[20] = true;
                    }
                    else if (!paramsRead[21] && ((object)(Reader.LocalName) == (object)(id432_IsCursorCloseOnCommitOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsCursorCloseOnCommitOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[21] = true;
                    }
                    else if (!paramsRead[22] && ((object)(Reader.LocalName) == (object)(id433_IsLocalCursorDefault)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsLocalCursorDefault = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[22] = true;
                    }
                    else if (!paramsRead[23] && ((object)(Reader.LocalName) == (object)(id434_IsTrustworthyOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // The flag index matches the member's position in the UnknownNode name
                        // list below. This keeps slots 23 to 28 paired with their elements.
                        o.@IsTrustworthyOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[23] = true;
                    }
                    else if (!paramsRead[24] && ((object)(Reader.LocalName) == (object)(id435_IsDbChainingOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsDbChainingOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[24] = true;
                    }
                    else if (!paramsRead[25] && ((object)(Reader.LocalName) == (object)(id436_IsParameterizationForced)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsParameterizationForced = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[25] = true;
                    }
                    else if (!paramsRead[26] && ((object)(Reader.LocalName) == (object)(id437_IsBrokerEnabled)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsBrokerEnabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[26] = true;
                    }
                    else if (!paramsRead[27] && ((object)(Reader.LocalName) == (object)(id438_IsDateCorrelationOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        o.@IsDateCorrelationOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[27] = true;
                    }
                    else if (!paramsRead[28] && ((object)(Reader.LocalName) == (object)(id439_IsHonorBrokerPriorityOn)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Slot 28 is the last, which is why the array was sized 29.
                        o.@IsHonorBrokerPriorityOn = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[28] = true;
                    }
                    else {
                        // Reports any unmatched or repeated child, listing every member name that
                        // this reader accepts.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :DatabaseID, :DatabaseName, :SnapshotIsolationState, :IsReadCommittedSnapshotOn, :RecoveryModel, :PageVerifyOption, :IsAutoCloseOn, :IsAutoShrinkOn, :IsAutoCreateStatsOn, :IsAutoUpdateStatsOn, :IsAutoUpdateStatsAsyncOn, :IsAnsiNullDefaultOn, :IsAnsiNullsOn, :IsAnsiPaddingOn, :IsAnsiWarningsOn, :IsArithabortOn, :IsConcatNullYieldsNullOn, :IsNumericRoundabortOn, :IsQuotedIdentifierOn, :IsRecursiveTriggersOn, :IsCursorCloseOnCommitOn, :IsLocalCursorDefault, :IsTrustworthyOn, :IsDbChainingOn, :IsParameterizationForced, :IsBrokerEnabled, :IsDateCorrelationOn, :IsHonorBrokerPriorityOn");
                    }
                }
                else {
                    // Non-element content directly inside the property element is reported with
                    // the same expected-name list.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :DatabaseID, :DatabaseName, :SnapshotIsolationState, :IsReadCommittedSnapshotOn, :RecoveryModel, :PageVerifyOption, :IsAutoCloseOn, :IsAutoShrinkOn, :IsAutoCreateStatsOn, :IsAutoUpdateStatsOn, :IsAutoUpdateStatsAsyncOn, :IsAnsiNullDefaultOn, :IsAnsiNullsOn, :IsAnsiPaddingOn, :IsAnsiWarningsOn, :IsArithabortOn, :IsConcatNullYieldsNullOn, :IsNumericRoundabortOn, :IsQuotedIdentifierOn, :IsRecursiveTriggersOn, :IsCursorCloseOnCommitOn, :IsLocalCursorDefault, :IsTrustworthyOn, :IsDbChainingOn, :IsParameterizationForced, :IsBrokerEnabled, :IsDateCorrelationOn, :IsHonorBrokerPriorityOn");
                }
                Reader.MoveToContent();
                // Guards the long branch chain so that a pass which fails to advance the reader is
                // caught by the base class.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the closing tag of the property element.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one SysFullTextPropertyList element: PropertyListID, Name, PrincipalID, the
        /// ReferencedFullTextIndexes list and a list of property list entries. Unlike
        /// ReferencedFullTextIndexes, the entry list is created when missing, so it is always
        /// non-null on return.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList Read124_SysFullTextPropertyList(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (((object)(xsiType)) == null) {
            }
            else {
                // A type name other than id20_SysFullTextPropertyList, or a different namespace,
                // throws.
                if (((object)(xsiType.Name) != (object)(id20_SysFullTextPropertyList)) || ((object)(xsiType.Namespace) != (object)(id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            // The entry list is created before the empty-element check. Even
            // <SysFullTextPropertyList/> therefore returns with an empty, non-null entry list.
            if ((object)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)(o.@FullTextPropertyListEntrys))) == null) {
                o.@FullTextPropertyListEntrys = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> a_1_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)(o.@FullTextPropertyListEntrys));
            // Slot 4 belongs to the entry list and is never set, so several
            // FullTextPropertyListEntrys elements all append to one list, just as slot 0 does for
            // the index list.
            bool[] paramsRead = new bool[5];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode((object)o);
                }
            }
            Reader.MoveToElement();
            // Returns early with defaults for the three scalar members and the list created above.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (((object)(Reader.LocalName) == (object)(id105_ReferencedFullTextIndexes)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
                            // Only ReferencedFullTextIndexes is skipped when its property is null.
                            // The entry list below is created instead.
                            if ((a_0 == null) || Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // SysEntry children become items through Read133_SysEntry,
                                        // and other children are reported without an owning
                                        // object.
                                        if (((object)(Reader.LocalName) == (object)(id4_SysEntry)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                                            if ((object)(a_0) == null) Reader.Skip();
                                            else a_0.Add(Read133_SysEntry(true, true));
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
                    else if (!paramsRead[1] && ((object)(Reader.LocalName) == (object)(id113_PropertyListID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // PropertyListID must be int text. Bad or out-of-range text throws and
                        // stops the whole read.
                        o.@PropertyListID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object)(Reader.LocalName) == (object)(id5_Name)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // Name is taken once as raw text, and a repeat goes to UnknownNode.
                        o.@Name = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object)(Reader.LocalName) == (object)(id119_PrincipalID)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // PrincipalID follows the same once-only int rule as PropertyListID.
                        o.@PrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((object)(Reader.LocalName) == (object)(id440_FullTextPropertyListEntrys)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                        // A nil entry-list element is consumed and leaves the list as it is, which
                        // is non-null because of the earlier creation.
                        if (!ReadNull()) {
                            // Creates the list again if it is still null, so items below always
                            // have a list to join.
                            if ((object)(((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)(o.@FullTextPropertyListEntrys))) == null) {
                                o.@FullTextPropertyListEntrys = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>();
                            }
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> a_39 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)(o.@FullTextPropertyListEntrys));
                            // An empty <FullTextPropertyListEntrys/> adds nothing and moves past
                            // the element.
                            if (Reader.IsEmptyElement) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations2 = 0;
                                int readerCount2 = ReaderCount;
                                // Reads entries until the entry list's end tag. It uses its own
                                // counter pair, separate from the outer loop.
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        // Only SysFullTextPropertyListEntry children are read,
                                        // through Read123_SysFullTextPropertyListEntry with nil
                                        // and type checks. A nil child appends null.
                                        if (((object)(Reader.LocalName) == (object)(id201_SysFullTextPropertyListEntry)) && ((object)(Reader.NamespaceURI) == (object)(id2_Item))) {
                                            if ((object)(a_39) == null) Reader.Skip();
                                            else a_39.Add(Read123_SysFullTextPropertyListEntry(true, true));
                                        }
                                        else {
                                            // Other elements inside the entry list are reported
                                            // with no owning object, naming the expected entry
                                            // element.
                                            UnknownNode(null, ":SysFullTextPropertyListEntry");
                                        }
                                    }
                                    else {
                                        // Non-element content inside the entry list is reported
                                        // the same way.
                                        UnknownNode(null, ":SysFullTextPropertyListEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations2, ref readerCount2);
                                }
                                // Consumes the entry list's end tag so the outer loop continues
                                // with the object's next child.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Unmatched children, or repeats of the three once-only scalars, are
                        // reported with the five accepted names.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :PropertyListID, :Name, :PrincipalID, :FullTextPropertyListEntrys");
                    }
                }
                else {
                    // Non-element nodes at the object's level are reported with the same expected
                    // names.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :PropertyListID, :Name, :PrincipalID, :FullTextPropertyListEntrys");
                }
                Reader.MoveToContent();
                // The outer guard runs once per handled child, after the cursor has moved to the
                // next content node.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the property list's end tag and leaves the cursor on whatever follows it
            // for the caller.
            ReadEndElement();
            return o;
        }
    }

    #pragma warning restore 1591
}
