/*
 * Turns XML elements into schema-element objects for DDL triggers and for the four kinds of rule
 * and default bindings. It is part of a reader class derived from XmlSerializationReader and
 * shares that class's Reader cursor and name fields. Each concrete reader checks an optional
 * xsi:type, handles xsi:nil and creates its object. It then reports stray attributes, walks the
 * child elements (filling scalar properties once each and appending to list properties) and
 * finishes on the matching end tag. The readers for SysDefinableEntry and SysBinding only inspect
 * xsi:type and hand off to a concrete reader with type checking turned off. Each reader expects
 * the cursor on its start element.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Xml;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Garvibex.SchemaEngine.SchemaElements;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysDdlTrigger element and returns the filled object, or null when isNullable
        /// is set and the element carries xsi:nil. When checkType is set, an xsi:type naming
        /// anything other than id58_SysDDLTrigger in id2_Item throws, while a missing xsi:type is
        /// accepted. Read54_SysDefinableEntry calls it with checkType false after matching the type
        /// itself.
        /// </summary>
        private SchemaElements.Concrete.SysDdlTrigger Read56_SysDDLTrigger(bool isNullable, bool checkType) {
            // Fetched only when checkType is set, so a null here means either no check was asked
            // for or the element has no xsi:type; both pass the test below.
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            // An absent xsi:type lands in this empty branch and the element is treated as this
            // type.
            if (((object)(xsiType) == null)) {
            }
            else {
                // Name and namespace must both match, so an xsi:type with the right name but a
                // different namespace still throws.
                if ((((xsiType.Name != id58_SysDDLTrigger)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            // The nil test comes after the type test, so a nil element whose xsi:type names
            // another type throws instead of returning null.
            if (isNull) return null;
            // The object exists before any content is read, so an element with no children yields
            // a trigger whose properties keep whatever the constructor gave them.
            SysDdlTrigger o = new SysDdlTrigger();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Creating the event list here means the returned trigger has a non-null
            // DDLTriggerEvents on every return path below, even when the XML has no such child.
            if ((o.DDLTriggerEvents == null)) {
                o.DDLTriggerEvents = new System.Collections.Generic.List<SysDDLTriggerEvent>();
            }
            System.Collections.Generic.List<SysDDLTriggerEvent> a_17_0 = o.DDLTriggerEvents;
            // Flags at indexes 1 to 14 follow the order the scalar branches test them below. Once
            // a flag is true, a later element of the same name falls through to UnknownNode. For
            // two Name elements, the first value is kept and the second is reported as unknown.
            bool[] paramsRead = new bool[16];
            // Every attribute that is not an xmlns declaration is passed to UnknownNode, which
            // reports it without stopping the read.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            // Returns the cursor from the last attribute to the element node, which IsEmptyElement
            // and ReadStartElement below need.
            Reader.MoveToElement();
            // A self-closing element has no end tag, so it is consumed with Skip and the object is
            // returned at once instead of entering the child loop and ReadEndElement.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            // Moves inside the trigger element; MoveToContent then passes over whitespace and
            // comments so the loop test starts on the first real child or the end tag.
            Reader.ReadStartElement();
            Reader.MoveToContent();
            // These counters go to CheckReaderCount at the bottom of each pass, which the base
            // class uses to detect a loop that has stopped moving the reader.
            int whileIterations = 0;
            int readerCount = ReaderCount;
            // Children are handled until the trigger's end tag; NodeType None ends the loop if the
            // input runs out first.
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                // Non-element nodes that MoveToContent does not skip, such as text, go to the
                // UnknownNode call in the last else branch.
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // ReferencedFullTextIndexes is a wrapper whose SysEntry children are appended
                    // to the list the property returns. Every occurrence of the wrapper adds more
                    // items, so two wrappers holding two entries each give four items.
                    if ((((Reader.LocalName == id105_ReferencedFullTextIndexes)) 
                                && ((Reader.NamespaceURI == id2_Item)))) {
                        // A wrapper marked xsi:nil is consumed by ReadNull and leaves the list as
                        // it was.
                        if (!ReadNull()) {
                            // The list is fetched from the property at this moment. If it is null,
                            // the whole wrapper is skipped, because no list is created here as is
                            // done for DDLTriggerEvents.
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                // Puts the cursor on the first SysEntry child, or on the wrapper's
                                // end tag if the wrapper holds only whitespace.
                                Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only elements named by id4_SysEntry in id2_Item become
                                        // entries; any other child is reported with SysEntry as
                                        // the expected name.
                                        if ((((Reader.LocalName == id4_SysEntry)) 
                                                    && ((Reader.NamespaceURI == id2_Item)))) {
                                            if ((a_1_0_0 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Read133_SysEntry is called with both flags set,
                                                // and whatever it returns is appended in document
                                                // order.
                                                a_1_0_0.Add(Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            // The null object argument means the report is not
                                            // tied to the trigger instance, unlike the reports
                                            // made at the trigger level.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    // Uses its own counter pair, so progress inside the wrapper is
                                    // tracked apart from the outer loop.
                                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                // Consumes the wrapper's end tag so the outer loop resumes at the
                                // wrapper's next sibling.
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // From here each scalar child is tried in turn, matched on local name and
                        // namespace and gated by its paramsRead flag. Children may therefore
                        // arrive in any order: ObjectID before Name still fills both.
                        if (((((!paramsRead[1] && (Reader.LocalName == id134_Definition)) 
                                    && (Reader.NamespaceURI == id2_Item)) 
                                    && (Reader.LocalName == id134_Definition)) 
                                    && (Reader.NamespaceURI == id2_Item))) {
                            // ReadElementString returns the text content and moves past the end
                            // tag; it throws if the element holds child elements instead of plain
                            // text.
                            o.Definition = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((!paramsRead[2] && (Reader.LocalName == id131_UsesAnsiNulls)) 
                                        && (Reader.NamespaceURI == id2_Item)) 
                                        && (Reader.LocalName == id131_UsesAnsiNulls))) {
                                // XmlConvert.ToBoolean takes only true, false, 1 and 0 after
                                // trimming whitespace, so text such as True or yes throws
                                // FormatException and ends the whole read.
                                o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((!paramsRead[3] && (Reader.LocalName == id135_UsesQuotedIdentifier)) 
                                            && (Reader.NamespaceURI == id2_Item)) 
                                            && (Reader.LocalName == id135_UsesQuotedIdentifier))) {
                                    o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((!paramsRead[4] && (Reader.LocalName == id136_IsSchemaBound)) 
                                                && (Reader.NamespaceURI == id2_Item)) 
                                                && (Reader.LocalName == id136_IsSchemaBound))) {
                                        // Same boolean parsing as above; a missing IsSchemaBound
                                        // element leaves the property at its constructor value,
                                        // since nothing sets it in that case.
                                        o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((!paramsRead[5] && (Reader.LocalName == id137_ContainsFullTextIndexReference)) 
                                                    && (Reader.NamespaceURI == id2_Item)) 
                                                    && (Reader.LocalName == id137_ContainsFullTextIndexReference))) {
                                            o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if ((((!paramsRead[6] && (Reader.LocalName == id5_Name)) 
                                                        && (Reader.NamespaceURI == id2_Item)) 
                                                        && (Reader.LocalName == id5_Name))) {
                                                // A self-closing Name element gives an empty string,
                                                // not null, because ReadElementString returns the
                                                // empty text content.
                                                o.Name = Reader.ReadElementString();
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if ((((!paramsRead[7] && (Reader.LocalName == id106_ObjectID)) 
                                                            && (Reader.NamespaceURI == id2_Item)) 
                                                            && (Reader.LocalName == id106_ObjectID))) {
                                                    // XmlConvert.ToInt32 parses invariant integer text,
                                                    // so 42 gives 42. A value past Int32.MaxValue throws
                                                    // OverflowException, and non-numeric text throws
                                                    // FormatException.
                                                    o.ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if ((((!paramsRead[8] && (Reader.LocalName == id128_ParentObjectID)) 
                                                                && (Reader.NamespaceURI == id2_Item)) 
                                                                && (Reader.LocalName == id128_ParentObjectID))) {
                                                        // Parsed the same way as ObjectID; the two IDs are
                                                        // separate children with separate flags, so either
                                                        // may be present without the other.
                                                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if ((((!paramsRead[9] && (Reader.LocalName == id158_IsDisabled)) 
                                                                    && (Reader.NamespaceURI == id2_Item)) 
                                                                    && (Reader.LocalName == id158_IsDisabled))) {
                                                            o.IsDisabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if ((((!paramsRead[10] && (Reader.LocalName == id159_IsNotForReplication)) 
                                                                        && (Reader.NamespaceURI == id2_Item)) 
                                                                        && (Reader.LocalName == id159_IsNotForReplication))) {
                                                                // Flags 9 to 13 guard the remaining booleans in the
                                                                // order they appear in this chain.
                                                                o.IsNotForReplication = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if ((((!paramsRead[11] && (Reader.LocalName == id171_IsInsteadOfTrigger)) 
                                                                            && (Reader.NamespaceURI == id2_Item)) 
                                                                            && (Reader.LocalName == id171_IsInsteadOfTrigger))) {
                                                                    o.IsInsteadOfTrigger = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if ((((!paramsRead[12] && (Reader.LocalName == id140_IsRecompiled)) 
                                                                                && (Reader.NamespaceURI == id2_Item)) 
                                                                                && (Reader.LocalName == id140_IsRecompiled))) {
                                                                        o.IsRecompiled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if ((((!paramsRead[13] && (Reader.LocalName == id141_NullOnNullInput)) 
                                                                                    && (Reader.NamespaceURI == id2_Item)) 
                                                                                    && (Reader.LocalName == id141_NullOnNullInput))) {
                                                                            o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if ((((!paramsRead[14] && (Reader.LocalName == id142_ExecuteAsPrincipalID)) 
                                                                                        && (Reader.NamespaceURI == id2_Item)) 
                                                                                        && (Reader.LocalName == id142_ExecuteAsPrincipalID))) {
                                                                                // Last flagged scalar; index 14 is the highest flag
                                                                                // the chain sets.
                                                                                o.ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                // DDLTriggerEvents is not guarded by a flag, so it
                                                                                // may appear any number of times, and each
                                                                                // occurrence appends its events to the same list.
                                                                                if ((((Reader.LocalName == id312_DDLTriggerEvents)) 
                                                                                            && ((Reader.NamespaceURI == id2_Item)))) {
                                                                                    // A nil DDLTriggerEvents element is consumed by
                                                                                    // ReadNull and adds nothing.
                                                                                    if (!ReadNull()) {
                                                                                        if ((o.DDLTriggerEvents == null)) {
                                                                                            o.DDLTriggerEvents = new System.Collections.Generic.List<SysDDLTriggerEvent>();
                                                                                        }
                                                                                        System.Collections.Generic.List<SchemaElements.Concrete.SysDDLTriggerEvent> a_17_0_0 = o.DDLTriggerEvents;
                                                                                        // An empty DDLTriggerEvents element adds nothing,
                                                                                        // but the list still exists because it was created
                                                                                        // before the loop.
                                                                                        if (Reader.IsEmptyElement) {
                                                                                            Reader.Skip();
                                                                                        }
                                                                                        else {
                                                                                            // Steps inside the wrapper so its SysDDLTriggerEvent
                                                                                            // children can be read one by one.
                                                                                            Reader.ReadStartElement();
                                                                                            Reader.MoveToContent();
                                                                                            int whileIterations1 = 0;
                                                                                            int readerCount1 = ReaderCount;
                                                                                            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                                                                                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                                                                                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                                                                                    // Children must match id211_SysDDLTriggerEvent in
                                                                                                    // id2_Item; other elements inside the wrapper are
                                                                                                    // reported with that expected name.
                                                                                                    if ((((Reader.LocalName == id211_SysDDLTriggerEvent)) 
                                                                                                                && ((Reader.NamespaceURI == id2_Item)))) {
                                                                                                        if ((a_17_0_0 == null)) {
                                                                                                            Reader.Skip();
                                                                                                        }
                                                                                                        else {
                                                                                                            // Each event is read by Read55_SysDDLTriggerEvent
                                                                                                            // with nullability and type checking on and appended
                                                                                                            // in document order.
                                                                                                            a_17_0_0.Add(Read55_SysDDLTriggerEvent(true, true));
                                                                                                        }
                                                                                                    }
                                                                                                    else {
                                                                                                        UnknownNode(null, ":SysDDLTriggerEvent");
                                                                                                    }
                                                                                                }
                                                                                                else {
                                                                                                    UnknownNode(null, ":SysDDLTriggerEvent");
                                                                                                }
                                                                                                Reader.MoveToContent();
                                                                                                // Separate counters again, so a stalled event loop
                                                                                                // is caught independently of the outer one.
                                                                                                CheckReaderCount(ref whileIterations1, ref readerCount1);
                                                                                            }
                                                                                            // Consumes the wrapper's end tag before control
                                                                                            // returns to the trigger-level loop.
                                                                                            ReadEndElement();
                                                                                        }
                                                                                    }
                                                                                }
                                                                                else {
                                                                                    // Reached by any unrecognised element, including a
                                                                                    // repeat of an already-read scalar; the expected
                                                                                    // names listed cover all sixteen children this
                                                                                    // reader accepts.
                                                                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :Name, :ObjectID, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :DDLTriggerEvents");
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
                    // Non-element nodes directly under the trigger are reported with the same list
                    // of expected names.
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :Name, :ObjectID, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :DDLTriggerEvents");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            // Consumes the trigger's end tag, leaving the caller's cursor on whatever follows the
            // element.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads an element declared as the abstract SysDefinableEntry. An xsi:type matching
        /// id58_SysDDLTrigger in id2_Item is handed to Read56_SysDDLTrigger, and any other foreign
        /// type throws. Without a derived type, the element yields null when nil and otherwise
        /// throws, because no abstract instance can be built.
        /// </summary>
        private SchemaElements.SysDefinableEntry Read54_SysDefinableEntry(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id57_SysDefinableEntry)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    if ((((xsiType.Name == id58_SysDDLTrigger)) 
                                && ((xsiType.Namespace == id2_Item)))) {
                        // checkType is passed as false because the type has just been matched
                        // here; isNullable is passed on unchanged.
                        return Read56_SysDDLTrigger(isNullable, false);
                    }
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            // Reached when xsi:type is absent, names SysDefinableEntry itself, or checkType was
            // false.
            if (isNull) return null;
            // Any non-nil element reaching this line fails, since only the derived trigger type
            // can be constructed.
            throw CreateAbstractTypeException("SysDefinableEntry", "");
        }
        
        /// <summary>
        /// Reads a SysTypeRuleBinding element through the same steps as the trigger reader, with
        /// the ReferencedFullTextIndexes list and two integer children, UserTypeID and
        /// RuleObjectID. Read59_SysBinding calls it with checkType false once
        /// id56_SysTypeRuleBinding matches.
        /// </summary>
        private SchemaElements.Concrete.SysTypeRuleBinding Read60_SysTypeRuleBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id56_SysTypeRuleBinding)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            SchemaElements.Concrete.SysTypeRuleBinding o = new SchemaElements.Concrete.SysTypeRuleBinding();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Flags 1 and 2 mark UserTypeID and RuleObjectID as read; a repeat of either falls
            // through to UnknownNode and the first value stays.
            bool[] paramsRead = new bool[3];
            // Attributes other than xmlns declarations are reported, as for the trigger.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // A self-closing binding returns an object whose IDs keep their constructor values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations = 0;
            int readerCount = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((((Reader.LocalName == id105_ReferencedFullTextIndexes)) 
                                && ((Reader.NamespaceURI == id2_Item)))) {
                        // As in the trigger reader, entries are appended to the list the property
                        // returns, and a null list causes the whole wrapper to be skipped.
                        if (!ReadNull()) {
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if ((((Reader.LocalName == id4_SysEntry)) 
                                                    && ((Reader.NamespaceURI == id2_Item)))) {
                                            if ((a_1_0_0 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Entries go through Read133_SysEntry with both
                                                // flags set, the same path the other readers in this
                                                // file use.
                                                a_1_0_0.Add(Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (((((!paramsRead[1] && (Reader.LocalName == id199_UserTypeID)) 
                                    && (Reader.NamespaceURI == id2_Item)) 
                                    && (Reader.LocalName == id199_UserTypeID)) 
                                    && (Reader.NamespaceURI == id2_Item))) {
                            // Non-integer or out-of-range text throws out of this method, so one
                            // bad ID stops the whole read rather than leaving a default.
                            o.UserTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((!paramsRead[2] && (Reader.LocalName == id313_RuleObjectID)) 
                                        && (Reader.NamespaceURI == id2_Item)) 
                                        && (Reader.LocalName == id313_RuleObjectID))) {
                                o.RuleObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                // The expected names passed here cover the three children this
                                // type accepts.
                                UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :UserTypeID, :RuleObjectID");
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :UserTypeID, :RuleObjectID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            // Consumes the binding's end tag before returning the filled object.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysColumnDefaultBinding element with integer children ObjectID, ColumnID and
        /// DefaultObjectID beside the ReferencedFullTextIndexes list. Read59_SysBinding reaches it
        /// when xsi:type matches id55_SysColumnDefaultBinding.
        /// </summary>
        private SchemaElements.Concrete.SysColumnDefaultBinding Read61_SysColumnDefaultBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id55_SysColumnDefaultBinding)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            SchemaElements.Concrete.SysColumnDefaultBinding o = new SchemaElements.Concrete.SysColumnDefaultBinding();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Flags 1 to 3 guard ObjectID, ColumnID and DefaultObjectID in that order.
            bool[] paramsRead = new bool[4];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            // An empty element returns with all three IDs unset by this reader.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations = 0;
            int readerCount = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((((Reader.LocalName == id105_ReferencedFullTextIndexes)) 
                                && ((Reader.NamespaceURI == id2_Item)))) {
                        if (!ReadNull()) {
                            // A null list from the property means the wrapper is skipped whole and
                            // its entries are lost.
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if ((((Reader.LocalName == id4_SysEntry)) 
                                                    && ((Reader.NamespaceURI == id2_Item)))) {
                                            if ((a_1_0_0 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                a_1_0_0.Add(Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Every pass tests all names, so DefaultObjectID appearing before ObjectID
                        // still fills both.
                        if (((((!paramsRead[1] && (Reader.LocalName == id106_ObjectID)) 
                                    && (Reader.NamespaceURI == id2_Item)) 
                                    && (Reader.LocalName == id106_ObjectID)) 
                                    && (Reader.NamespaceURI == id2_Item))) {
                            o.ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((!paramsRead[2] && (Reader.LocalName == id116_ColumnID)) 
                                        && (Reader.NamespaceURI == id2_Item)) 
                                        && (Reader.LocalName == id116_ColumnID))) {
                                o.ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((!paramsRead[3] && (Reader.LocalName == id314_DefaultObjectID)) 
                                            && (Reader.NamespaceURI == id2_Item)) 
                                            && (Reader.LocalName == id314_DefaultObjectID))) {
                                    o.DefaultObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    // Lists the four children this type accepts.
                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :ColumnID, :DefaultObjectID");
                                }
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :ColumnID, :DefaultObjectID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysColumnRuleBinding element with integer children ObjectID, ColumnID and
        /// RuleObjectID beside the ReferencedFullTextIndexes list. Read59_SysBinding reaches it
        /// through id54_SysColumnRuleBinding.
        /// </summary>
        private SchemaElements.Concrete.SysColumnRuleBinding Read62_SysColumnRuleBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id54_SysColumnRuleBinding)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            SchemaElements.Concrete.SysColumnRuleBinding o = new SchemaElements.Concrete.SysColumnRuleBinding();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Flags 1 to 3 guard ObjectID, ColumnID and RuleObjectID in that order.
            bool[] paramsRead = new bool[4];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations = 0;
            int readerCount = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((((Reader.LocalName == id105_ReferencedFullTextIndexes)) 
                                && ((Reader.NamespaceURI == id2_Item)))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if ((((Reader.LocalName == id4_SysEntry)) 
                                                    && ((Reader.NamespaceURI == id2_Item)))) {
                                            if ((a_1_0_0 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Entries are appended in document order, as in the
                                                // other readers.
                                                a_1_0_0.Add(Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (((((!paramsRead[1] && (Reader.LocalName == id106_ObjectID)) 
                                    && (Reader.NamespaceURI == id2_Item)) 
                                    && (Reader.LocalName == id106_ObjectID)) 
                                    && (Reader.NamespaceURI == id2_Item))) {
                            // ObjectID and ColumnID are parsed exactly as in the column default
                            // binding reader.
                            o.ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((!paramsRead[2] && (Reader.LocalName == id116_ColumnID)) 
                                        && (Reader.NamespaceURI == id2_Item)) 
                                        && (Reader.LocalName == id116_ColumnID))) {
                                o.ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((!paramsRead[3] && (Reader.LocalName == id313_RuleObjectID)) 
                                            && (Reader.NamespaceURI == id2_Item)) 
                                            && (Reader.LocalName == id313_RuleObjectID))) {
                                    // RuleObjectID uses the same id313_RuleObjectID name as the
                                    // type rule binding, so the two bindings are told apart by
                                    // their element or xsi:type, not by this child.
                                    o.RuleObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    // Lists the four children this type accepts.
                                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :ColumnID, :RuleObjectID");
                                }
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :ColumnID, :RuleObjectID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            // Consumes the binding's end tag before returning.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysTypeDefaultBinding element with integer children UserTypeID and
        /// DefaultObjectID beside the ReferencedFullTextIndexes list. Read59_SysBinding reaches it
        /// through id53_SysTypeDefaultBinding.
        /// </summary>
        private SchemaElements.Concrete.SysTypeDefaultBinding Read119_SysTypeDefaultBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id53_SysTypeDefaultBinding)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            if (isNull) return null;
            SchemaElements.Concrete.SysTypeDefaultBinding o = new SchemaElements.Concrete.SysTypeDefaultBinding();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Flags 1 and 2 guard UserTypeID and DefaultObjectID.
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(o)));
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations = 0;
            int readerCount = ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((((Reader.LocalName == id105_ReferencedFullTextIndexes)) 
                                && ((Reader.NamespaceURI == id2_Item)))) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_1_0_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_1_0_0 == null) 
                                        || Reader.IsEmptyElement)) {
                                Reader.Skip();
                            }
                            else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = ReaderCount;
                                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if ((((Reader.LocalName == id4_SysEntry)) 
                                                    && ((Reader.NamespaceURI == id2_Item)))) {
                                            if ((a_1_0_0 == null)) {
                                                Reader.Skip();
                                            }
                                            else {
                                                // Entries are added through Read133_SysEntry with
                                                // both flags set.
                                                a_1_0_0.Add(Read133_SysEntry(true, true));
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
                                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else {
                        if (((((!paramsRead[1] && (Reader.LocalName == id199_UserTypeID)) 
                                    && (Reader.NamespaceURI == id2_Item)) 
                                    && (Reader.LocalName == id199_UserTypeID)) 
                                    && (Reader.NamespaceURI == id2_Item))) {
                            // UserTypeID shares its element name with the type rule binding; which
                            // object it lands in depends only on which reader is running.
                            o.UserTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((!paramsRead[2] && (Reader.LocalName == id314_DefaultObjectID)) 
                                        && (Reader.NamespaceURI == id2_Item)) 
                                        && (Reader.LocalName == id314_DefaultObjectID))) {
                                // DefaultObjectID shares id314_DefaultObjectID with the column
                                // default binding reader.
                                o.DefaultObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                // Lists the three children this type accepts.
                                UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :UserTypeID, :DefaultObjectID");
                            }
                        }
                    }
                }
                else {
                    UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :UserTypeID, :DefaultObjectID");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            // Consumes the end tag so the caller continues after this element.
            ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads an element declared as the abstract SysBinding and picks one of four concrete
        /// binding readers from the xsi:type name in id2_Item. The names are tested one after
        /// another and the first match returns. A type outside the four throws, and no SysBinding
        /// itself is ever built.
        /// </summary>
        private SchemaElements.SysBinding Read59_SysBinding(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = ReadNull();
            if (checkType) {
            if (((object)(xsiType) == null)) {
            }
            else {
                if ((((xsiType.Name != id52_SysBinding)) 
                            || ((xsiType.Namespace != id2_Item)))) {
                    // Example: an xsi:type matching id55_SysColumnDefaultBinding fails the first
                    // two tests and returns Read61_SysColumnDefaultBinding(isNullable, false).
                    if ((((xsiType.Name == id53_SysTypeDefaultBinding)) 
                                && ((xsiType.Namespace == id2_Item)))) {
                        // Each delegated call passes checkType false so the concrete reader does
                        // not repeat the xsi:type test.
                        return Read119_SysTypeDefaultBinding(isNullable, false);
                    }
                    if ((((xsiType.Name == id54_SysColumnRuleBinding)) 
                                && ((xsiType.Namespace == id2_Item)))) {
                        return Read62_SysColumnRuleBinding(isNullable, false);
                    }
                    if ((((xsiType.Name == id55_SysColumnDefaultBinding)) 
                                && ((xsiType.Namespace == id2_Item)))) {
                        return Read61_SysColumnDefaultBinding(isNullable, false);
                    }
                    if ((((xsiType.Name == id56_SysTypeRuleBinding)) 
                                && ((xsiType.Namespace == id2_Item)))) {
                        return Read60_SysTypeRuleBinding(isNullable, false);
                    }
                    // A type not among the four bindings, or one in another namespace, ends here.
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            }
            // With no derived xsi:type there is no concrete class to construct, so only a nil
            // element succeeds.
            if (isNull) return null;
            // Any non-nil element without a derived xsi:type fails here.
            throw CreateAbstractTypeException("SysBinding", "");
        }
    }
}
