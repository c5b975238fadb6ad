/*
 * Builds SysFileGroup, SysType, SysSchema, SysRoleMember, SysExecutableDependency and
 * SysExecutableXmlCollectionDependency objects from XML. There is one reader method per type, and
 * all of them work through the XmlReader held by the XmlSerializationReader base class. Each
 * method checks the element's xsi:type and xsi:nil markers, creates the object, reports stray
 * attributes, then walks the child elements in any order and converts each known one into the
 * matching property. Every type also accepts a ReferencedFullTextIndexes wrapper: its SysEntry
 * children go to Read133_SysEntry and are appended to the list the object already holds. A method
 * must be entered with the reader on the start tag of the element it reads, and it leaves the
 * reader just past that element's end tag, so a caller can invoke these methods one after another.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System;
    using System.Xml;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using System.Xml.Schema;
    using System.Collections.Generic;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Builds one SysFileGroup from the current element. When isNullable is true, an element
        /// marked xsi:nil yields null. When checkType is true, an xsi:type other than
        /// id29_SysFileGroup in the id2_Item namespace is rejected. A child that is absent leaves
        /// whatever value the SysFileGroup constructor set, so an omitted DataSpaceID cannot be
        /// told apart from one that was written with that same value.
        /// </summary>
        private SysFileGroup Read112_SysFileGroup(bool isNullable, bool checkType) {
            // The xsi:type attribute is fetched first, while the reader still sits on the start
            // tag, because ReadNull and the later steps move the reader away from it.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // ReadNull returns true only for an element carrying xsi:nil. When isNullable is
                // false, the marker is never looked at, and a nil element is read as an ordinary,
                // empty object.
                isNull = this.ReadNull();
            }
            // The type test runs before the null return, so a nil element whose xsi:type names
            // another type still throws. An element with no xsi:type attribute at all is accepted
            // as SysFileGroup.
            if ((checkType && (!(xsiType == null)))) {
                if (((xsiType.Name != this.id29_SysFileGroup) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            // The object exists before any child is read, so every property starts at its
            // constructor value and is overwritten only by elements that are present in the XML.
            SysFileGroup o = new SysFileGroup();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            // Slots 1 to 5 mark Name, DataSpaceID, Type, IsDefault and IsReadOnly as already read.
            // Slot 0 is never set, because the ReferencedFullTextIndexes branch below does not
            // consult a flag.
            bool[] paramsRead = new bool[6];
            // SysFileGroup maps nothing to attributes. Every attribute except an xmlns declaration
            // is passed to UnknownNode together with the object under construction, so the report
            // can name its owner.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // MoveToElement brings the reader back from the last attribute to the element node;
            // IsEmptyElement and ReadStartElement below give the right answer only there.
            Reader.MoveToElement();
            // A self-closing SysFileGroup element is consumed by Skip and returns a new object
            // with no properties taken from XML, not null; the nil case was handled earlier.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            // This counter pair is handed to CheckReaderCount after each pass, which lets the base
            // class detect a loop that has stopped advancing the reader.
            int whileIterations116_Tick = 0;
            int readCount116_Tick = ReaderCount;
            // Children are read until the parent's end tag. NodeType None ends the loop at end of
            // input, so a truncated document cannot keep the loop running. Every branch is tested
            // on every pass, so children may appear in any order.
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // This wrapper is matched without a paramsRead guard, so each occurrence adds
                    // its entries to the same list. Two wrappers with two SysEntry children each
                    // leave four entries, not two.
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        // A wrapper marked xsi:nil is handled entirely by ReadNull. It leaves the
                        // list as it was and does not clear entries read from an earlier wrapper.
                        if (!ReadNull()) {
                            // Entries go into the list the object already holds; the property is
                            // never replaced. If the getter yields null, or the wrapper is
                            // self-closing, the whole wrapper is skipped and nothing is added.
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations58 = 0;
                                int readerCount59 = ReaderCount;
                                // The inner loop walks the wrapper's own children. It has its own
                                // counter pair, so progress is checked separately from the outer
                                // loop over SysFileGroup's children.
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only SysEntry elements in the id2_Item namespace become
                                        // entries. Read133_SysEntry is called with both nil and
                                        // type checking on, and whatever it returns is appended in
                                        // document order.
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // Other elements inside the wrapper are reported with
                                            // no owning object and with :SysEntry as the only
                                            // expected name; reading then continues with the next
                                            // sibling.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations58, ref readerCount59);
                                }
                                // Consumes the wrapper's end tag, which returns the outer loop to
                                // the level of SysFileGroup's own children.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Each scalar branch needs the local name, the namespace and a clear flag.
                        // A second Name element therefore fails here and falls through to the
                        // final UnknownNode call, and the first value is kept.
                        if ((((Reader.LocalName == this.id5_Name) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                // ReadElementString returns the element's text and moves past its
                                // end tag. An empty Name element gives an empty string, not null.
                                string name = Reader.ReadElementString();
                                o.Name = name;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id112_DataSpaceID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    int dataSpaceID;
                                    // XmlConvert.ToInt32 accepts a signed whole number, so "42"
                                    // gives 42. Text such as "4.5", or an empty element, throws
                                    // FormatException, and "3000000000" throws OverflowException.
                                    // Either exception ends the whole read.
                                    dataSpaceID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    o.DataSpaceID = dataSpaceID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((Reader.LocalName == this.id122_Type) 
                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                            && (!paramsRead[3]))) {
                                    {
                                        Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType dataSpaceType;
                                        // The text is handed to Read83_DataSpaceType to become a
                                        // DataSpaceType value; how unrecognised text is treated
                                        // depends on that method.
                                        dataSpaceType = Read83_DataSpaceType(Reader.ReadElementString());
                                        o.Type = dataSpaceType;
                                    }
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((Reader.LocalName == this.id355_IsDefault) 
                                                && (Reader.NamespaceURI == this.id2_Item)) 
                                                && (!paramsRead[4]))) {
                                        {
                                            bool isDefault;
                                            // XmlConvert.ToBoolean follows XML Schema: "true" and
                                            // "1" give true, "false" and "0" give false. Any other
                                            // text, including "True" with a capital letter, throws
                                            // FormatException.
                                            isDefault = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                            o.IsDefault = isDefault;
                                        }
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((Reader.LocalName == this.id406_IsReadOnly) 
                                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                                    && (!paramsRead[5]))) {
                                            {
                                                bool isReadOnly;
                                                isReadOnly = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                o.IsReadOnly = isReadOnly;
                                            }
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            // This branch is reached by an element in the wrong
                                            // namespace, an element with an unknown name, or a
                                            // scalar that was already read. The string lists the
                                            // names this type expects, for use in the unknown-node
                                            // report.
                                            UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :DataSpaceID, :Type, :IsDefault, :IsReadOnly");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else {
                    // Text or CDATA between the children also lands here, because SysFileGroup
                    // takes no character content of its own.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :DataSpaceID, :Type, :IsDefault, :IsReadOnly");
                }
                // MoveToContent steps over white space, comments and processing instructions, so
                // the next loop test sees an element, text or an end tag.
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations116_Tick, ref readCount116_Tick);
            }
            // Consumes SysFileGroup's end tag; the caller resumes on whatever node follows it.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Builds one SysType in the same order of steps as Read112_SysFileGroup, with sixteen
        /// scalar children. The ranges of its byte and short properties are enforced only by the
        /// XmlConvert calls, which throw on values that do not fit.
        /// </summary>
        private SysType Read113_SysType(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            // With checkType true, an xsi:type is accepted only when its local name equals
            // id28_SysType and its namespace equals id2_Item; a mismatch in either throws before
            // any child is read.
            if ((checkType && (!(xsiType == null)))) {
                if (((xsiType.Name != this.id28_SysType) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            SysType o = new SysType();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            // Seventeen slots serve sixteen scalars. Slot 1 is Name, and slots 2 to 16 follow the
            // branch order below, from SystemTypeID to IsMemoryOptimized. Slot 0 is never set.
            bool[] paramsRead = new bool[17];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing SysType returns the fresh object: the list gets no entries, and every
            // numeric property keeps its constructor value.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations193_Tick = 0;
            int readCount193_Tick = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // As in the other readers, repeated ReferencedFullTextIndexes wrappers all
                    // append to one list, in the order they appear.
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            // The list comes from the object's own getter. The explicit cast
                            // throws InvalidCastException if that getter returns a non-null
                            // collection that is not a List<SysEntry>.
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations135 = 0;
                                int readerCount136 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Anything inside the wrapper other than a SysEntry in the
                                        // id2_Item namespace goes to UnknownNode and does not stop
                                        // the read.
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations135, ref readerCount136);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if ((((Reader.LocalName == this.id5_Name) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                string name = Reader.ReadElementString();
                                o.Name = name;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id341_SystemTypeID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    byte systemTypeID;
                                    // SystemTypeID must fit in a byte: "200" converts, while "256"
                                    // throws OverflowException.
                                    systemTypeID = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                                    o.SystemTypeID = systemTypeID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((Reader.LocalName == this.id199_UserTypeID) 
                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                            && (!paramsRead[3]))) {
                                    {
                                        int userTypeID;
                                        // UserTypeID, SchemaID, PrincipalID, DefaultObjectID,
                                        // RuleObjectID and TypeTableObjectID all use ToInt32. Each
                                        // accepts the signed 32-bit range and throws on decimals
                                        // or empty text.
                                        userTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                        o.UserTypeID = userTypeID;
                                    }
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((Reader.LocalName == this.id127_SchemaID) 
                                                && (Reader.NamespaceURI == this.id2_Item)) 
                                                && (!paramsRead[4]))) {
                                        {
                                            int schemaID;
                                            schemaID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                            o.SchemaID = schemaID;
                                        }
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((Reader.LocalName == this.id119_PrincipalID) 
                                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                                    && (!paramsRead[5]))) {
                                            {
                                                int principalID;
                                                principalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                o.PrincipalID = principalID;
                                            }
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if ((((Reader.LocalName == this.id342_MaxLength) 
                                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                                        && (!paramsRead[6]))) {
                                                {
                                                    short maxLength;
                                                    // MaxLength is a short: "-1" and "32767" convert,
                                                    // while "40000" throws OverflowException.
                                                    maxLength = System.Xml.XmlConvert.ToInt16(Reader.ReadElementString());
                                                    o.MaxLength = maxLength;
                                                }
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if ((((Reader.LocalName == this.id343_Precision) 
                                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                                            && (!paramsRead[7]))) {
                                                    {
                                                        byte precision;
                                                        // Precision and Scale are read as separate bytes.
                                                        // Nothing here compares them, so a Scale of 10 with
                                                        // a Precision of 5 is stored exactly as given.
                                                        precision = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                                                        o.Precision = precision;
                                                    }
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if ((((Reader.LocalName == this.id344_Scale) 
                                                                && (Reader.NamespaceURI == this.id2_Item)) 
                                                                && (!paramsRead[8]))) {
                                                        {
                                                            byte scale;
                                                            scale = System.Xml.XmlConvert.ToByte(Reader.ReadElementString());
                                                            o.Scale = scale;
                                                        }
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if ((((Reader.LocalName == this.id345_CollationName) 
                                                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                                                    && (!paramsRead[9]))) {
                                                            {
                                                                // CollationName is kept as raw text. An empty
                                                                // element stores an empty string, and an absent one
                                                                // leaves the constructor value.
                                                                string collationName = Reader.ReadElementString();
                                                                o.CollationName = collationName;
                                                            }
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if ((((Reader.LocalName == this.id346_IsNullable) 
                                                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                                                        && (!paramsRead[10]))) {
                                                                {
                                                                    bool nullable;
                                                                    // This IsNullable child is a property of the SysType
                                                                    // being read. It is unrelated to the isNullable
                                                                    // parameter, which only decides whether xsi:nil on
                                                                    // the SysType element itself is honoured.
                                                                    nullable = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                    o.IsNullable = nullable;
                                                                }
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if ((((Reader.LocalName == this.id319_IsUserDefined) 
                                                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                                                            && (!paramsRead[11]))) {
                                                                    {
                                                                        bool isUserDefined;
                                                                        isUserDefined = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                        o.IsUserDefined = isUserDefined;
                                                                    }
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if ((((Reader.LocalName == this.id314_DefaultObjectID) 
                                                                                && (Reader.NamespaceURI == this.id2_Item)) 
                                                                                && (!paramsRead[12]))) {
                                                                        {
                                                                            int defaultObjectID;
                                                                            // Object ids are stored as plain integers; no lookup
                                                                            // of the objects they name happens while reading.
                                                                            defaultObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                                            o.DefaultObjectID = defaultObjectID;
                                                                        }
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if ((((Reader.LocalName == this.id313_RuleObjectID) 
                                                                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                                                                    && (!paramsRead[13]))) {
                                                                            {
                                                                                int ruleObjectID;
                                                                                ruleObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                                                o.RuleObjectID = ruleObjectID;
                                                                            }
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if ((((Reader.LocalName == this.id407_IsTableType) 
                                                                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                                                                        && (!paramsRead[14]))) {
                                                                                {
                                                                                    bool isTableType;
                                                                                    isTableType = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                                    o.IsTableType = isTableType;
                                                                                }
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                if ((((Reader.LocalName == this.id408_TypeTableObjectID) 
                                                                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                                                                            && (!paramsRead[15]))) {
                                                                                    {
                                                                                        int typeTableObjectID;
                                                                                        // As with the other ids, "0" is stored as 0, the
                                                                                        // same value an absent element would leave only if
                                                                                        // the constructor also sets 0.
                                                                                        typeTableObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                                                        o.TypeTableObjectID = typeTableObjectID;
                                                                                    }
                                                                                    paramsRead[15] = true;
                                                                                }
                                                                                else {
                                                                                    if ((((Reader.LocalName == this.id408_IsMemoryOptimized) 
                                                                                                && (Reader.NamespaceURI == this.id2_Item)) 
                                                                                                && (!paramsRead[16]))) {
                                                                                        {
                                                                                            bool isMemoryOptimized;
                                                                                            // IsMemoryOptimized is the last named branch; it
                                                                                            // takes the value only while flag 16 is still clear.
                                                                                            isMemoryOptimized = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                                            o.IsMemoryOptimized = isMemoryOptimized;
                                                                                        }
                                                                                        paramsRead[16] = true;
                                                                                    }
                                                                                    else {
                                                                                        // A misplaced, unknown or repeated child is passed
                                                                                        // to UnknownNode with this list of names for the
                                                                                        // report, and the loop goes on with the next
                                                                                        // sibling.
                                                                                        UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :SystemTypeID, :UserTypeID, :SchemaID, :PrincipalID, :MaxLength, :Precision, :Scale, :CollationName, :IsNullable, :IsUserDefined, :DefaultObjectID, :RuleObjectID, :IsTableType, :TypeTableObjectID");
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
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :SystemTypeID, :UserTypeID, :SchemaID, :PrincipalID, :MaxLength, :Precision, :Scale, :CollationName, :IsNullable, :IsUserDefined, :DefaultObjectID, :RuleObjectID, :IsTableType, :TypeTableObjectID");
                }
                Reader.MoveToContent();
                // The progress check runs after every child, whether that child was converted,
                // skipped or reported.
                CheckReaderCount(ref whileIterations193_Tick, ref readCount193_Tick);
            }
            // Consumes SysType's end tag before the filled object is returned.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Builds one SysSchema from a Name, a SchemaID and a PrincipalID, plus any
        /// ReferencedFullTextIndexes wrappers, in the same sequence of steps as the readers above.
        /// </summary>
        private SysSchema Read114_SysSchema(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // A mismatch in either the local name id27_SysSchema or the namespace raises the
                // unknown-type exception; a missing xsi:type is not an error.
                if (((xsiType.Name != this.id27_SysSchema) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            SysSchema o = new SysSchema();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            // Slots 1, 2 and 3 track Name, SchemaID and PrincipalID; slot 0 is never set.
            bool[] paramsRead = new bool[4];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing SysSchema element returns an object whose three scalars keep their
            // constructor values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations370_Tick = 0;
            int readCount370_Tick = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                // Skip consumes a self-closing ReferencedFullTextIndexes element
                                // whole, so an empty wrapper adds nothing and needs no
                                // ReadEndElement.
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations312 = 0;
                                int readerCount313 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations312, ref readerCount313);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Worked case: children PrincipalID 5 then Name "sales" fill PrincipalID
                        // first and Name second, because order does not matter; SchemaID keeps its
                        // constructor value.
                        if ((((Reader.LocalName == this.id5_Name) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                string name = Reader.ReadElementString();
                                o.Name = name;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id127_SchemaID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    int schemaID;
                                    // A non-numeric SchemaID throws FormatException out of this
                                    // method, and the partly filled object is lost with it.
                                    schemaID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    o.SchemaID = schemaID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((Reader.LocalName == this.id119_PrincipalID) 
                                            && (Reader.NamespaceURI == this.id2_Item)) 
                                            && (!paramsRead[3]))) {
                                    {
                                        int principalID;
                                        principalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                        o.PrincipalID = principalID;
                                    }
                                    paramsRead[3] = true;
                                }
                                else {
                                    // The expected names are reported here; the Name, SchemaID or
                                    // PrincipalID already set stay as they are.
                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :SchemaID, :PrincipalID");
                                }
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :SchemaID, :PrincipalID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations370_Tick, ref readCount370_Tick);
            }
            // Consumes SysSchema's end tag so the caller sees the next sibling.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Builds one SysRoleMember from MemberPrincipalID and RolePrincipalID. Unlike the readers
        /// above, it has no Name child.
        /// </summary>
        private SysRoleMember Read115_SysRoleMember(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // With checkType set, only an xsi:type naming id26_SysRoleMember in the id2_Item
                // namespace passes.
                if (((xsiType.Name != this.id26_SysRoleMember) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            SysRoleMember o = new SysRoleMember();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            // Slot 1 tracks MemberPrincipalID and slot 2 tracks RolePrincipalID, so each may be
            // taken at most once.
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // An empty SysRoleMember element leaves both ids at their constructor values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations488_Tick = 0;
            int readCount488_Tick = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations430 = 0;
                                int readerCount431 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Entries read here join the SysRoleMember's list in
                                                // document order, after any entries already in it.
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations430, ref readerCount431);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Both ids are stored exactly as read; nothing checks that they differ or
                        // that they name existing principals.
                        if ((((Reader.LocalName == this.id409_MemberPrincipalID) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                int memberPrincipalID;
                                memberPrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                o.MemberPrincipalID = memberPrincipalID;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id410_RolePrincipalID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    int rolePrincipalID;
                                    rolePrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    o.RolePrincipalID = rolePrincipalID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                // A third id element, or a repeated one, reaches this report
                                // instead of overwriting a value already read.
                                UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :MemberPrincipalID, :RolePrincipalID");
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :MemberPrincipalID, :RolePrincipalID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations488_Tick, ref readCount488_Tick);
            }
            // Consumes SysRoleMember's end tag.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Builds one SysExecutableDependency from a ReferencingID and a ReferencedID. Read117_Item
        /// uses the same child names and conversions for SysExecutableXmlCollectionDependency.
        /// </summary>
        private SysExecutableDependency Read116_SysExecutableDependency(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // The accepted xsi:type is id25_SysExecutableDependency in the id2_Item namespace;
                // any other explicit type throws.
                if (((xsiType.Name != this.id25_SysExecutableDependency) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            SysExecutableDependency o = new SysExecutableDependency();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing element returns the object with both ids at their constructor values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations566_Tick = 0;
            int readCount566_Tick = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations508 = 0;
                                int readerCount509 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // The returned entry is appended as is, in document
                                                // order.
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations508, ref readerCount509);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Each id may appear only once. A second ReferencingID goes to
                        // UnknownNode, and the first value stays.
                        if ((((Reader.LocalName == this.id411_ReferencingID) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                int referencingID;
                                // "12" becomes 12, while the empty string from a self-closing
                                // ReferencingID throws FormatException.
                                referencingID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                o.ReferencingID = referencingID;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id412_ReferencedID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    int referencedID;
                                    referencedID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    o.ReferencedID = referencedID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                // The report lists the three names this type expects.
                                UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID");
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations566_Tick, ref readCount566_Tick);
            }
            // Consumes the end tag and returns the dependency.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Builds SysExecutableXmlCollectionDependency. The body matches
        /// Read116_SysExecutableDependency child for child; it differs only in the object it
        /// creates and the xsi:type name it accepts.
        /// </summary>
        private SysExecutableXmlCollectionDependency Read117_Item(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (!(xsiType == null)))) {
                // Here the xsi:type local name is compared with id24_Item, together with the usual
                // id2_Item namespace.
                if (((xsiType.Name != this.id24_Item) 
                            || (xsiType.Namespace != this.id2_Item))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            // The object is created only after the type and nil checks, so a rejected or nil
            // element never produces one.
            SysExecutableXmlCollectionDependency o = new SysExecutableXmlCollectionDependency();
			_ = (List<SysEntry>)o.ReferencedFullTextIndexes;
            // Slots 1 and 2 track ReferencingID and ReferencedID.
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing element yields an object with both ids at their constructor values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations644_Tick = 0;
            int readCount644_Tick = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (Reader.NamespaceURI == this.id2_Item))) {
                        if (!ReadNull()) {
                            List<SysEntry> fullTextIndexes = (List<SysEntry>)o.ReferencedFullTextIndexes;
                            if (((fullTextIndexes == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations586 = 0;
                                int readerCount587 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((Reader.LocalName == this.id4_SysEntry) 
                                                    && (Reader.NamespaceURI == this.id2_Item))) {
                                            if ((fullTextIndexes == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Entries are appended after anything already in the
                                                // list, in document order.
                                                fullTextIndexes.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations586, ref readerCount587);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Both id branches require the id2_Item namespace; the same local name in
                        // any other namespace goes to UnknownNode.
                        if ((((Reader.LocalName == this.id411_ReferencingID) 
                                    && (Reader.NamespaceURI == this.id2_Item)) 
                                    && (!paramsRead[1]))) {
                            {
                                int referencingID;
                                referencingID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                o.ReferencingID = referencingID;
                            }
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((Reader.LocalName == this.id412_ReferencedID) 
                                        && (Reader.NamespaceURI == this.id2_Item)) 
                                        && (!paramsRead[2]))) {
                                {
                                    int referencedID;
                                    // ReferencedID gets the same ToInt32 conversion: whole numbers
                                    // in the signed 32-bit range only.
                                    referencedID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    o.ReferencedID = referencedID;
                                }
                                paramsRead[2] = true;
                            }
                            else {
                                // Unknown, misplaced or repeated children are reported here, and
                                // reading continues.
                                UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID");
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ReferencingID, :ReferencedID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations644_Tick, ref readCount644_Tick);
            }
            // Consumes the end tag before the object is returned. If any conversion or type check
            // above fails, its exception propagates and no object is returned.
            ReadEndElement();
            return o;
        }
    }
}
