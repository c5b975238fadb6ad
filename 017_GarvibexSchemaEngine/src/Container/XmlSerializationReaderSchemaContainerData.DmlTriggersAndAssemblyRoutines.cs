/*
 * Deserializes SQL trigger, trigger event, assembly stored procedure and assembly scalar function
 * elements from the shared XmlReader into SchemaElements objects. Two dispatchers resolve abstract
 * table-child base types by matching the xsi:type attribute and handing off to a concrete reader.
 * Each concrete reader makes the same pass: it checks xsi:type and xsi:nil, creates the object and
 * reports stray attributes. It then loops over child elements, matching each by local name and the
 * id2_Item namespace and converting its text with XmlConvert. Nested lists are filled by inner
 * loops that call Read133_SysEntry or Read52_SysDMLTriggerEvent per item. Every reader consumes
 * its own end tag, so the caller's loop resumes at the next sibling.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Diagnostics.CodeAnalysis;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one DML trigger element into a new SysDmlTrigger. isNullable lets an xsi:nil
        /// element yield null, and checkType makes the method verify xsi:type itself; dispatchers
        /// pass false after matching the type. Scalar children are each accepted once, guarded by
        /// paramsRead. ReferencedFullTextIndexes and DMLTriggerEvents have no flag, so a repeated
        /// wrapper is processed again instead of being reported as unknown.
        /// </summary>
        private SchemaElements.Concrete.SysDmlTrigger Read53_SysDMLTrigger(bool isNullable, bool checkType) {
            // GetXsiType runs first, while the reader still sits on the start tag. ReadNull may
            // skip past a nil element, after which that element's attributes can no longer be
            // read.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // An xsi:nil="true" element is consumed here and isNull is set. The type check
                // below still runs before null is returned, so a nil element with a foreign
                // xsi:type still throws.
                isNull = this.ReadNull();
            }
            if (checkType) {
                // A missing xsi:type is accepted, as is exactly the SysDMLTrigger name in the
                // id2_Item namespace. Any other pair throws, including the right name in another
                // namespace, because this reader does not dispatch to other types.
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id78_SysDMLTrigger) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    // CreateUnknownTypeException builds an exception naming the unexpected
                    // qualified type, and throwing it ends the read at this element.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            // The object is built before any field is read, so properties whose elements are
            // absent from the XML keep the values the SysDmlTrigger constructor gives them.
            SchemaElements.Concrete.SysDmlTrigger o = new SchemaElements.Concrete.SysDmlTrigger();
            // Guarantees a non-null event list, so event elements read later always have a list to
            // add to, even if the constructor leaves the property unset.
            if ((o.DMLTriggerEvents == null)) {
                o.DMLTriggerEvents = new System.Collections.Generic.List<SchemaElements.Concrete.SysDMLTriggerEvent>();
            }
            System.Collections.Generic.List<SchemaElements.Concrete.SysDMLTriggerEvent> a_1_0 = o.DMLTriggerEvents;
            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Holds one flag per member slot. A flag set to true means the matching element is
            // accepted only the first time it appears; indexes 1 to 16 track the scalar fields
            // tested below.
            bool[] paramsRead = new bool[18];
            // Walks every attribute on the start tag. Anything other than an xmlns declaration is
            // passed to UnknownNode with the new object as context, and no attribute ever sets a
            // property.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // Returns from the attribute walk to the start tag, so IsEmptyElement and
            // ReadStartElement see the element itself rather than its last attribute.
            this.Reader.MoveToElement();
            // A self-closing element has no content and no end tag. Skip consumes it and the
            // object is returned with constructor values, without reaching ReadEndElement below.
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            // Enters the element's content. MoveToContent then passes over whitespace, comments
            // and processing instructions to land on the first child or on the end tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // These counters are handed to CheckReaderCount on each pass, which lets the base
            // class detect a loop that stops advancing the reader.
            int whileIterations0 = 0;
            int readerCount0 = this.ReaderCount;
            // The loop runs over children until the closing tag. It also stops on NodeType None,
            // which the reader reports at end of input, so it cannot run past the end of the
            // document.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // The full-text index wrapper is tested before the flagged chain and has no
                    // flag, so it may appear at any position and more than once.
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // ReadNull consumes an xsi:nil wrapper and leaves the list untouched. Only
                        // a non-nil wrapper is walked for items.
                        if ((this.ReadNull() == false)) {
                            // The property value is cast to List<SysEntry>. A null value, or an
                            // empty wrapper, sends the whole wrapper to Skip and adds no entries.
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0_tmp1 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_8_0_tmp1 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                this.Reader.Skip();
                            }
                            else {
                                // Steps inside the wrapper. The inner loop mirrors the outer one
                                // and keeps its own pair of CheckReaderCount counters.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_8_0_tmp1 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Each SysEntry child is read with nullable and type
                                                // checking on, and the result is appended, so the
                                                // list order follows document order.
                                                a_8_0_tmp1.Add(((SchemaElements.SysEntry)(this.Read133_SysEntry(true, true))));
                                            }
                                        }
                                        else {
                                            // Any other element inside the wrapper is reported to
                                            // UnknownNode with :SysEntry as the expected name and
                                            // is consumed there. Non-element nodes in the else
                                            // below take the same path.
                                            this.UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, @":SysEntry");
                                    }
                                    // Skips whitespace and comments between items, so the loop
                                    // test sees either the next item or the wrapper's end tag.
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's end tag, which returns control to the
                                // trigger's child loop.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Each scalar branch fires only while its flag is false. Example: with
                        // <Name>a</Name><Name>b</Name>, the first sets Name to a and flag 1. The
                        // second fails this test and every later one, ends in UnknownNode, and
                        // Name stays a.
                        if ((((paramsRead[1] == false) 
                                    && (this.Reader.LocalName == this.id5_Name)) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            // ReadElementString returns the element's text and moves past its end
                            // tag. An empty element gives an empty string, and an element holding
                            // child elements makes it throw an XmlException.
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            // Document order of fields does not matter. Every child starts again
                            // at the top of this chain and is matched by name and flag.
                            if ((((paramsRead[2] == false) 
                                        && (this.Reader.LocalName == this.id106_ObjectID)) 
                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                // XmlConvert.ToInt32 parses invariant-culture integers and allows
                                // surrounding whitespace and a leading sign. Text such as abc
                                // throws FormatException, and 2147483648 throws OverflowException;
                                // either exception propagates out of this method.
                                o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((paramsRead[3] == false) 
                                            && (this.Reader.LocalName == this.id119_PrincipalID)) 
                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                    o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((paramsRead[4] == false) 
                                                && (this.Reader.LocalName == this.id127_SchemaID)) 
                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((paramsRead[5] == false) 
                                                    && (this.Reader.LocalName == this.id134_Definition)) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            o.Definition = this.Reader.ReadElementString();
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if ((((paramsRead[6] == false) 
                                                        && (this.Reader.LocalName == this.id131_UsesAnsiNulls)) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                // XmlConvert.ToBoolean trims whitespace and then
                                                // accepts only true, false, 1 and 0. So
                                                // <UsesAnsiNulls>1</UsesAnsiNulls> sets true, while
                                                // True with a capital letter throws FormatException.
                                                o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if ((((paramsRead[7] == false) 
                                                            && (this.Reader.LocalName == this.id135_UsesQuotedIdentifier)) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                    o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if ((((paramsRead[8] == false) 
                                                                && (this.Reader.LocalName == this.id136_IsSchemaBound)) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                        o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if ((((paramsRead[9] == false) 
                                                                    && (this.Reader.LocalName == this.id137_ContainsFullTextIndexReference)) 
                                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                            o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            if ((((paramsRead[10] == false) 
                                                                        && (this.Reader.LocalName == this.id128_ParentObjectID)) 
                                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                o.ParentObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                                paramsRead[10] = true;
                                                            }
                                                            else {
                                                                if ((((paramsRead[11] == false) 
                                                                            && (this.Reader.LocalName == this.id158_IsDisabled)) 
                                                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                    o.IsDisabled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                    paramsRead[11] = true;
                                                                }
                                                                else {
                                                                    if ((((paramsRead[12] == false) 
                                                                                && (this.Reader.LocalName == this.id159_IsNotForReplication)) 
                                                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                        o.IsNotForReplication = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                        paramsRead[12] = true;
                                                                    }
                                                                    else {
                                                                        if ((((paramsRead[13] == false) 
                                                                                    && (this.Reader.LocalName == this.id171_IsInsteadOfTrigger)) 
                                                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                            o.IsInsteadOfTrigger = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                            paramsRead[13] = true;
                                                                        }
                                                                        else {
                                                                            if ((((paramsRead[14] == false) 
                                                                                        && (this.Reader.LocalName == this.id140_IsRecompiled)) 
                                                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                                o.IsRecompiled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                paramsRead[14] = true;
                                                                            }
                                                                            else {
                                                                                if ((((paramsRead[15] == false) 
                                                                                            && (this.Reader.LocalName == this.id141_NullOnNullInput)) 
                                                                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                                    o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                                                    paramsRead[15] = true;
                                                                                }
                                                                                else {
                                                                                    if ((((paramsRead[16] == false) 
                                                                                                && (this.Reader.LocalName == this.id142_ExecuteAsPrincipalID)) 
                                                                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                                        // ExecuteAsPrincipalID is the last flagged field.
                                                                                        // After it, only the unflagged DMLTriggerEvents
                                                                                        // wrapper is tested before the unknown-element
                                                                                        // fallback.
                                                                                        o.ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                                                        paramsRead[16] = true;
                                                                                    }
                                                                                    else {
                                                                                        // DMLTriggerEvents has no paramsRead flag. A second
                                                                                        // wrapper therefore appends its events to the list
                                                                                        // the property holds, after those from the first
                                                                                        // wrapper.
                                                                                        if (((this.Reader.LocalName == this.id180_DMLTriggerEvents) 
                                                                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                                            // An xsi:nil wrapper is consumed by ReadNull and
                                                                                            // leaves the event list unchanged.
                                                                                            if ((this.ReadNull() == false)) {
                                                                                                // Creates a list only if DMLTriggerEvents has become
                                                                                                // null since construction. Otherwise the existing
                                                                                                // list keeps its earlier entries.
                                                                                                if ((o.DMLTriggerEvents == null)) {
                                                                                                    o.DMLTriggerEvents = new System.Collections.Generic.List<SchemaElements.Concrete.SysDMLTriggerEvent>();
                                                                                                }
                                                                                                System.Collections.Generic.List<SchemaElements.Concrete.SysDMLTriggerEvent> a_1_0_tmp2 = o.DMLTriggerEvents;
                                                                                                // An empty <DMLTriggerEvents/> is skipped as a
                                                                                                // whole, leaving the list as it was.
                                                                                                if ((this.Reader.IsEmptyElement == true)) {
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
                                                                                                            if (((this.Reader.LocalName == this.id181_SysDMLTriggerEvent) 
                                                                                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                                                                                if ((a_1_0_tmp2 == null)) {
                                                                                                                    this.Reader.Skip();
                                                                                                                }
                                                                                                                else {
                                                                                                                    // Each SysDMLTriggerEvent child goes to
                                                                                                                    // Read52_SysDMLTriggerEvent with nullable and type
                                                                                                                    // checking on. Its result is appended, so the events
                                                                                                                    // keep the order they have in the document.
                                                                                                                    a_1_0_tmp2.Add(((SchemaElements.Concrete.SysDMLTriggerEvent)(this.Read52_SysDMLTriggerEvent(true, true))));
                                                                                                                }
                                                                                                            }
                                                                                                            else {
                                                                                                                // A child with another name inside the events
                                                                                                                // wrapper is reported with :SysDMLTriggerEvent as
                                                                                                                // the expected name and consumed, without changing
                                                                                                                // the list.
                                                                                                                this.UnknownNode(null, @":SysDMLTriggerEvent");
                                                                                                            }
                                                                                                        }
                                                                                                        else {
                                                                                                            this.UnknownNode(null, @":SysDMLTriggerEvent");
                                                                                                        }
                                                                                                        this.Reader.MoveToContent();
                                                                                                        this.CheckReaderCount(ref whileIterations2, ref readerCount2);
                                                                                                    }
                                                                                                    this.ReadEndElement();
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                        else {
                                                                                            // Reached when an element matches no test, either
                                                                                            // because its name is unexpected or because its
                                                                                            // flagged field was already read. UnknownNode
                                                                                            // reports it with the full list of expected names
                                                                                            // and moves past it, so one stray element does not
                                                                                            // stop the read.
                                                                                            this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :DMLTriggerEvents");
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
                }
                else {
                    // Text, CDATA and other non-element nodes directly under the trigger are also
                    // passed to UnknownNode, which moves the reader past them.
                    this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :ParentObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :DMLTriggerEvents");
                }
                this.Reader.MoveToContent();
                // CheckReaderCount compares the reader's progress with the recorded counters. This
                // lets the base class stop a loop whose iterations no longer consume input.
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the trigger's end tag, so the method leaves the reader just after the
            // element it started on and the caller's loop resumes at the next sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads one trigger event with three fields, EventType, IsFirst and IsLast, each accepted
        /// once. Example:
        /// &lt;SysDMLTriggerEvent&gt;&lt;IsFirst&gt;true&lt;/IsFirst&gt;&lt;/SysDMLTriggerEvent&gt;
        /// yields an object with IsFirst true, while EventType and IsLast keep their constructor
        /// values.
        /// </summary>
        private SchemaElements.Concrete.SysDMLTriggerEvent Read52_SysDMLTriggerEvent(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
                // Only a missing xsi:type, or the SysDMLTriggerEvent name in id2_Item, passes.
                // This reader has no other types to hand off to, so any other type throws.
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id181_SysDMLTriggerEvent) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            SchemaElements.Concrete.SysDMLTriggerEvent o = new SchemaElements.Concrete.SysDMLTriggerEvent();
            // Holds three flags, indexed 0 to 2 in the order EventType, IsFirst, IsLast, which
            // stop each field from being read twice.
            bool[] paramsRead = new bool[3];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // A self-closing event element returns the fresh object without reading any children.
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations3 = 0;
            int readerCount3 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((((paramsRead[0] == false) 
                                && (this.Reader.LocalName == this.id177_EventType)) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // ReadElementString takes the element text and moves past its end tag, and
                        // Read45_DMLTriggerEvent then turns that string into the EventType value.
                        o.EventType = this.Read45_DMLTriggerEvent(this.Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        if ((((paramsRead[1] == false) 
                                    && (this.Reader.LocalName == this.id178_IsFirst)) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            // Boolean text follows the XmlConvert rules, so 0 and false both leave
                            // IsFirst false, and 1 and true set it.
                            o.IsFirst = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((paramsRead[2] == false) 
                                        && (this.Reader.LocalName == this.id179_IsLast)) 
                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                o.IsLast = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                // A repeated field, or any other child name, goes to UnknownNode
                                // with the three expected names and is consumed, leaving values
                                // already read in place.
                                this.UnknownNode(((object)(o)), @":EventType, :IsFirst, :IsLast");
                            }
                        }
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), @":EventType, :IsFirst, :IsLast");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations3, ref readerCount3);
            }
            // Consumes the event's end tag, so the caller's DMLTriggerEvents loop continues at the
            // next sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Resolves the abstract SysTableChildDefinableObject from xsi:type. Only the SysDMLTrigger
        /// type is handed on, to Read53 with checkType false because the type has just been matched
        /// here. With no xsi:type, or with the base name itself, no object can be built: the method
        /// yields null for a nil, nullable element and throws otherwise.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject Read51_SysTableChildDefinableObject(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id77_SysTableChildDefinableObject) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    // SysDMLTrigger is the only subtype recognised at this level. Any other name
                    // throws as an unknown type, including names that Read21_SysTableChildObject
                    // accepts.
                    if (((xsiType.Name == this.id78_SysDMLTrigger) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        // isNullable is passed through so Read53 applies its own nil check, and
                        // the cast returns the concrete trigger as the requested base type.
                        return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)(this.Read53_SysDMLTrigger(isNullable, false)));
                    }
                    else {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
            }
            // Reached when xsi:type is absent or names the base type, or when checkType is false.
            // A nil element ends here with null.
            if ((isNull == true)) {
                return null;
            }
            // No concrete subtype was named, so the abstract base cannot be instantiated and an
            // abstract-type exception is thrown.
            throw this.CreateAbstractTypeException("SysTableChildDefinableObject", "");
        }
        
        /// <summary>
        /// Resolves the abstract SysTableChildObject by matching xsi:type against a fixed list of
        /// subtype names. It delegates to the matching reader with checkType false. Tests run in
        /// sequence and the first match wins, and names outside the list throw
        /// CreateUnknownTypeException.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysTableChildObject Read21_SysTableChildObject(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id76_SysTableChildObject) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    // Each branch compares both the local name and the id2_Item namespace. A
                    // correct name in a different namespace therefore matches no branch and
                    // reaches the exception at the end.
                    if (((xsiType.Name == this.id77_SysTableChildDefinableObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read51_SysTableChildDefinableObject(isNullable, false)));
                    }
                    else {
                        if (((xsiType.Name == this.id78_SysDMLTrigger) 
                                    && (xsiType.Namespace == this.id2_Item))) {
                            // SysDMLTrigger is matched directly here as well, so a trigger goes
                            // straight to Read53 rather than through the definable-object reader.
                            return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read53_SysDMLTrigger(isNullable, false)));
                        }
                        else {
                            if (((xsiType.Name == this.id79_SysAssemblyDMLTrigger) 
                                        && (xsiType.Namespace == this.id2_Item))) {
                                // The assembly trigger and constraint subtypes below each go to
                                // their own reader. Each is called with checkType false, so it
                                // relies on the match made here instead of checking xsi:type
                                // again.
                                return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read47_SysAssemblyDMLTrigger(isNullable, false)));
                            }
                            else {
                                if (((xsiType.Name == this.id80_SysConstraint) 
                                            && (xsiType.Namespace == this.id2_Item))) {
                                    return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read22_SysConstraint(isNullable, false)));
                                }
                                else {
                                    if (((xsiType.Name == this.id81_SysForeignKeyConstraint) 
                                                && (xsiType.Namespace == this.id2_Item))) {
                                        return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read32_SysForeignKeyConstraint(isNullable, false)));
                                    }
                                    else {
                                        if (((xsiType.Name == this.id82_SysUniqueConstraint) 
                                                    && (xsiType.Namespace == this.id2_Item))) {
                                            return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read28_SysUniqueConstraint(isNullable, false)));
                                        }
                                        else {
                                            if (((xsiType.Name == this.id83_SysDefinableConstraint) 
                                                        && (xsiType.Namespace == this.id2_Item))) {
                                                return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read25_SysDefinableConstraint(isNullable, false)));
                                            }
                                            else {
                                                if (((xsiType.Name == this.id84_SysDefaultConstraint) 
                                                            && (xsiType.Namespace == this.id2_Item))) {
                                                    return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read29_SysDefaultConstraint(isNullable, false)));
                                                }
                                                else {
                                                    if (((xsiType.Name == this.id85_SysCheckConstraint) 
                                                                && (xsiType.Namespace == this.id2_Item))) {
                                                        return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read26_SysCheckConstraint(isNullable, false)));
                                                    }
                                                    else {
                                                        if (((xsiType.Name == this.id86_SysPrimaryKeyConstraint) 
                                                                    && (xsiType.Namespace == this.id2_Item))) {
                                                            return ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(this.Read24_SysPrimaryKeyConstraint(isNullable, false)));
                                                        }
                                                        else {
                                                            // Reached when xsi:type names none of the ten listed
                                                            // subtypes, or names one of them in another
                                                            // namespace. The read then ends with an unknown-type
                                                            // exception.
                                                            throw this.CreateUnknownTypeException(xsiType);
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
            // Only a missing xsi:type, the base type name, or checkType false leads here, and a
            // nil element then returns null.
            if ((isNull == true)) {
                return null;
            }
            // A non-nil element with no concrete subtype cannot be read into the abstract base, so
            // it throws.
            throw this.CreateAbstractTypeException("SysTableChildObject", "");
        }
        
        /// <summary>
        /// Reads an assembly stored procedure. Besides the shared ReferencedFullTextIndexes list,
        /// it reads Name, ObjectID, PrincipalID and SchemaID, then AssemblyID, AssemblyClass,
        /// AssemblyMethod, NullOnNullInput and ExecuteAsPrincipalID. It follows the same pattern as
        /// the trigger reader, without an event list and with ten flag slots.
        /// </summary>
        private SchemaElements.Concrete.SysAssemblyStoredProcedure Read35_SysAssemblyStoredProcedure(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
                // Only a missing xsi:type, or exactly SysAssemblyStoredProcedure in id2_Item, is
                // accepted. This reader has no subtypes to dispatch to.
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id75_SysAssemblyStoredProcedure) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            SchemaElements.Concrete.SysAssemblyStoredProcedure o = new SchemaElements.Concrete.SysAssemblyStoredProcedure();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Flags 1 to 9 guard the nine scalar fields, so each is accepted once and a repeat
            // falls through to UnknownNode.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // A self-closing element yields a procedure with its constructor values, and
            // ReferencedFullTextIndexes receives no new entries.
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations4 = 0;
            int readerCount4 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // As in the trigger reader, a nil wrapper, an empty wrapper or a null
                        // property value leaves the full-text index list without new entries.
                        if ((this.ReadNull() == false)) {
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0_tmp5 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_8_0_tmp5 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations5 = 0;
                                int readerCount5 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_8_0_tmp5 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries are appended in document order to the list
                                                // the property returned.
                                                a_8_0_tmp5.Add(((SchemaElements.SysEntry)(this.Read133_SysEntry(true, true))));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, @":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations5, ref readerCount5);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        if ((((paramsRead[1] == false) 
                                    && (this.Reader.LocalName == this.id5_Name)) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((paramsRead[2] == false) 
                                        && (this.Reader.LocalName == this.id106_ObjectID)) 
                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((paramsRead[3] == false) 
                                            && (this.Reader.LocalName == this.id119_PrincipalID)) 
                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                    o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((paramsRead[4] == false) 
                                                && (this.Reader.LocalName == this.id127_SchemaID)) 
                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((paramsRead[5] == false) 
                                                    && (this.Reader.LocalName == this.id172_AssemblyID)) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            // AssemblyID goes through XmlConvert.ToInt32, so 65536
                                            // is stored unchanged, while a value with a decimal
                                            // point such as 1.5 throws FormatException.
                                            o.AssemblyId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if ((((paramsRead[6] == false) 
                                                        && (this.Reader.LocalName == this.id173_AssemblyClass)) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                // AssemblyClass and AssemblyMethod are stored as raw
                                                // element text. An empty element gives an empty
                                                // string, not null.
                                                o.AssemblyClass = this.Reader.ReadElementString();
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if ((((paramsRead[7] == false) 
                                                            && (this.Reader.LocalName == this.id174_AssemblyMethod)) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                    o.AssemblyMethod = this.Reader.ReadElementString();
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if ((((paramsRead[8] == false) 
                                                                && (this.Reader.LocalName == this.id141_NullOnNullInput)) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                        // The same boolean rules apply here: true and 1 set
                                                        // NullOnNullInput, while false and 0 clear it.
                                                        o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if ((((paramsRead[9] == false) 
                                                                    && (this.Reader.LocalName == this.id142_ExecuteAsPrincipalID)) 
                                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                            // The property here is ExecuteAsPrincipalId, whereas
                                                            // the trigger reader sets ExecuteAsPrincipalID. Both
                                                            // match the same id142_ExecuteAsPrincipalID element
                                                            // name.
                                                            o.ExecuteAsPrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            // Any unmatched element, including a second copy of
                                                            // a field already read, is reported with the ten
                                                            // expected names and consumed.
                                                            this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID");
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
                    // Non-element content directly under the procedure is handed to UnknownNode as
                    // well, which moves past it.
                    this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations4, ref readerCount4);
            }
            // Consumes the procedure's end tag, so the caller resumes at the next sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads an assembly scalar function with the same fields, test order and flag layout as
        /// the stored-procedure reader. Only the created type and the accepted xsi:type name
        /// differ. A field added to one reader's chain is not picked up by the other, so both
        /// readers need the same edit to accept the same elements.
        /// </summary>
        private SchemaElements.Concrete.SysAssemblyScalarFunction Read40_SysAssemblyScalarFunction(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
                // xsi:type must be absent or SysAssemblyScalarFunction in id2_Item. A
                // stored-procedure type name here throws even though the fields are the same.
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id74_SysAssemblyScalarFunction) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if ((isNull == true)) {
                return null;
            }
            // The object is created before the children are read, so a function element with no
            // children returns constructor values.
            SchemaElements.Concrete.SysAssemblyScalarFunction o = new SchemaElements.Concrete.SysAssemblyScalarFunction();
            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Ten slots again: flags 1 to 9 follow the same field order as the stored-procedure
            // reader.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            if ((this.Reader.IsEmptyElement == true)) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations6 = 0;
            int readerCount6 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // The full-text index wrapper is matched before any flagged field and may
                    // repeat. Each repeat walks its items into the list the property returns.
                    if (((this.Reader.LocalName == this.id105_ReferencedFullTextIndexes) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        if ((this.ReadNull() == false)) {
                            System.Collections.Generic.List<SchemaElements.SysEntry> a_8_0_tmp9 = ((System.Collections.Generic.List<SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            if (((a_8_0_tmp9 == null) 
                                        || (this.Reader.IsEmptyElement == true))) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations7 = 0;
                                int readerCount7 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((this.Reader.LocalName == this.id4_SysEntry) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            if ((a_8_0_tmp9 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Items are read one at a time by Read133_SysEntry
                                                // and appended. The inner CheckReaderCount call
                                                // tracks this loop separately from the outer one.
                                                a_8_0_tmp9.Add(((SchemaElements.SysEntry)(this.Read133_SysEntry(true, true))));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, @":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, @":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations7, ref readerCount7);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // Every child starts again at the top of this chain, so the fields may
                        // appear in any order, and each is taken only while its flag is unset.
                        if ((((paramsRead[1] == false) 
                                    && (this.Reader.LocalName == this.id5_Name)) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            o.Name = this.Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else {
                            if ((((paramsRead[2] == false) 
                                        && (this.Reader.LocalName == this.id106_ObjectID)) 
                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                if ((((paramsRead[3] == false) 
                                            && (this.Reader.LocalName == this.id119_PrincipalID)) 
                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                    o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if ((((paramsRead[4] == false) 
                                                && (this.Reader.LocalName == this.id127_SchemaID)) 
                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if ((((paramsRead[5] == false) 
                                                    && (this.Reader.LocalName == this.id172_AssemblyID)) 
                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                            // An AssemblyID outside the Int32 range, such as
                                            // 2147483648, throws OverflowException and ends the
                                            // read.
                                            o.AssemblyId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            if ((((paramsRead[6] == false) 
                                                        && (this.Reader.LocalName == this.id173_AssemblyClass)) 
                                                        && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                o.AssemblyClass = this.Reader.ReadElementString();
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                if ((((paramsRead[7] == false) 
                                                            && (this.Reader.LocalName == this.id174_AssemblyMethod)) 
                                                            && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                    o.AssemblyMethod = this.Reader.ReadElementString();
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    if ((((paramsRead[8] == false) 
                                                                && (this.Reader.LocalName == this.id141_NullOnNullInput)) 
                                                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                        // ToBoolean trims surrounding whitespace, so
                                                        // <NullOnNullInput> true </NullOnNullInput> still
                                                        // reads as true.
                                                        o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        if ((((paramsRead[9] == false) 
                                                                    && (this.Reader.LocalName == this.id142_ExecuteAsPrincipalID)) 
                                                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                                                            // ToInt32 accepts a leading sign, so a principal id
                                                            // written as -1 is stored as -1.
                                                            o.ExecuteAsPrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                                            paramsRead[9] = true;
                                                        }
                                                        else {
                                                            // Unknown or repeated elements are passed to
                                                            // UnknownNode with the list of expected names, which
                                                            // reports them and moves past them.
                                                            this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID");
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
                    this.UnknownNode(((object)(o)), @":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID");
                }
                this.Reader.MoveToContent();
                // Each pass reports progress to CheckReaderCount, so a child that left the reader
                // in place cannot keep the loop running.
                this.CheckReaderCount(ref whileIterations6, ref readerCount6);
            }
            // Consumes the function's end tag, leaving the reader on whatever follows this element
            // inside its parent.
            this.ReadEndElement();
            return o;
        }
    }
}
