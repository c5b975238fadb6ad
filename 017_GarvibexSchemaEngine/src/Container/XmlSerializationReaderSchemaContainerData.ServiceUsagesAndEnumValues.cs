/*
 * Builds schema element objects from XML elements and turns element text into enum values: a
 * full-text property list entry, a service contract message usage, a service contract usage and an
 * event notification event type are read as objects, while spatial index grid density, spatial
 * index coordinate type and service message type validation are read from strings. Each object
 * reader runs the same steps in order: optional xsi:type check, xsi:nil handling, attribute
 * rejection, an early return for an empty element, a loop over child elements, and consumption of
 * the end tag. In the loop a paramsRead flag array lets each known child set its member at most
 * once, in any order. All name tests compare string references against the class's id fields. The
 * event type reader hands its child's text to Read97_EventNotificationEvent, and every enum reader
 * throws on text it does not list.
 */
namespace Garvibex.SchemaEngine.Container
{
    using System.Xml.Serialization;
    using System.Xml;
    using System.Xml.Schema;
    using System;
    using System.Diagnostics.CodeAnalysis;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one full-text property list entry whose four children map to paramsRead slots 0 to
        /// 3 in the order PropertyName, PropertySetGuid, PropertyIntID, PropertyDescription;
        /// members with no matching child keep the values the constructor gave them.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry Read123_SysFullTextPropertyListEntry(bool isNullable, bool checkType) {
            // The xsi:type attribute is looked up only when the caller asks for type checking;
            // otherwise xsiType stays null and the check below is skipped.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // ReadNull reports whether the element is marked xsi:nil, and when it is, the
                // element is consumed here so no content is parsed below.
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                // The casts to object make this a reference comparison, so a name matches only
                // when it is the same string instance as the id field; the id fields must hold the
                // instances the reader hands back, or even a correctly spelled type name is
                // rejected.
                if ((((object)(xsiType.Name) != (object)(this.id201_SysFullTextPropertyListEntry)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // The type check runs before this return, so a nil element that declares a foreign
            // xsi:type still throws rather than yielding null.
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry sysFullTextPropertyListEntry = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry();
            bool[] paramsRead = new bool[4];
            // No member is read from an attribute, so every attribute other than a namespace
            // declaration is passed to UnknownNode.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(sysFullTextPropertyListEntry)));
                }
            }
            // Moves back from the last attribute to the element itself; IsEmptyElement and
            // ReadStartElement give wrong results while positioned on an attribute.
            Reader.MoveToElement();
            // A self-closing element has no children or end tag, so it is skipped whole and the
            // object returns with its default member values.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return sysFullTextPropertyListEntry;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations15 = 0;
            // The iteration counter and the starting reader count are updated by CheckReaderCount
            // on every pass, which lets the base class notice a pass that did not move the reader.
            int readerCount15 = base.ReaderCount;
            // The loop stops at this element's end tag or at the end of input, where NodeType is
            // None.
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Once slot 0 is set, a second PropertyName child fails this test and falls
                    // through to UnknownNode, so the first value read is the one kept.
                    if ((!paramsRead[0] 
                                && (((object)(Reader.LocalName) == (object)(this.id255_PropertyName)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        sysFullTextPropertyListEntry.PropertyName = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if ((!paramsRead[1] 
                                && (((object)(Reader.LocalName) == (object)(this.id256_PropertySetGuid)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // XmlConvert.ToGuid throws a FormatException when the text is not a GUID,
                        // which aborts the whole read.
                        sysFullTextPropertyListEntry.PropertySetGuid = System.Xml.XmlConvert.ToGuid(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if ((!paramsRead[2] 
                                && (((object)(Reader.LocalName) == (object)(this.id257_PropertyIntID)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // XmlConvert.ToInt32 throws on non-numeric text and on values outside the
                        // int range; for example "2147483648" is one past int.MaxValue and raises
                        // an OverflowException.
                        sysFullTextPropertyListEntry.PropertyIntID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if ((!paramsRead[3] 
                                && (((object)(Reader.LocalName) == (object)(this.id258_PropertyDescription)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        sysFullTextPropertyListEntry.PropertyDescription = Reader.ReadElementString();
                        paramsRead[3] = true;
                    }
                    else {
                        // The colon-prefixed list names the expected children in the empty
                        // namespace and is handed to UnknownNode for reporting the unexpected
                        // element.
                        UnknownNode(((object)(sysFullTextPropertyListEntry)), ":PropertyName, :PropertySetGuid, :PropertyIntID, :PropertyDescription");
                    }
                }
                else {
                    // Non-element content such as text directly inside the entry is reported the
                    // same way as an unknown element.
                    UnknownNode(((object)(sysFullTextPropertyListEntry)), ":PropertyName, :PropertySetGuid, :PropertyIntID, :PropertyDescription");
                }
                // Skips whitespace, comments and processing instructions so the loop test sees the
                // next element or the end tag.
                Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations15, ref readerCount15);
            }
            // Consumes the closing tag, leaving the reader just past this element for the caller.
            ReadEndElement();
            return sysFullTextPropertyListEntry;
        }
        
        /// <summary>
        /// The match is exact and case-sensitive: "Medium" gives Medium, while "medium" or "
        /// Medium" reaches the default branch and throws.
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity Read107_SpatialIndexGridDensity(string s) {
            switch (s) {
                case @"Low":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.Low;
                case @"Medium":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.Medium;
                case @"High":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.High;
                default:
                    throw CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity));
            }
        }
        
        /// <summary>
        /// Accepts only the two texts "Geometry" and "Geography"; any other string, including an
        /// empty one, throws.
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType Read106_SpatialIndexCoordinateType(string s) {
            switch (s) {
                case @"Geometry":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType.Geometry;
                case @"Geography":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType.Geography;
                default:
                    throw CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType));
            }
        }
        
        /// <summary>
        /// Reads one service contract message usage: slot 0 holds MessageTypeID, slot 1
        /// IsSentByInitiator and slot 2 IsSentByTarget, each accepted once in any order.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage Read104_SysServiceContractMessageUsage(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if ((((object)(xsiType.Name) != (object)(this.id202_SysServiceContractMessageUsage)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage sysServiceContractMessageUsage = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage();
            bool[] paramsRead = new bool[3];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(sysServiceContractMessageUsage)));
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return sysServiceContractMessageUsage;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations20 = 0;
            int readerCount20 = base.ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((!paramsRead[0] 
                                && (((object)(Reader.LocalName) == (object)(this.id259_MessageTypeID)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // The message type id must be valid int text; an empty element gives an
                        // empty string, which XmlConvert.ToInt32 rejects with an exception.
                        sysServiceContractMessageUsage.MessageTypeID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if ((!paramsRead[1] 
                                && (((object)(Reader.LocalName) == (object)(this.id260_IsSentByInitiator)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // XmlConvert.ToBoolean accepts the XML Schema forms "true", "false", "1"
                        // and "0" with surrounding whitespace trimmed; "True" or "yes" throws.
                        sysServiceContractMessageUsage.IsSentByInitiator = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if ((!paramsRead[2] 
                                && (((object)(Reader.LocalName) == (object)(this.id261_IsSentByTarget)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        sysServiceContractMessageUsage.IsSentByTarget = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else {
                        UnknownNode(((object)(sysServiceContractMessageUsage)), ":MessageTypeID, :IsSentByInitiator, :IsSentByTarget");
                    }
                }
                else {
                    UnknownNode(((object)(sysServiceContractMessageUsage)), ":MessageTypeID, :IsSentByInitiator, :IsSentByTarget");
                }
                Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations20, ref readerCount20);
            }
            ReadEndElement();
            return sysServiceContractMessageUsage;
        }
        
        /// <summary>
        /// Reads one service contract usage whose only child, ServiceContractID, fills paramsRead
        /// slot 0; a repeated ServiceContractID child goes to UnknownNode.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage Read102_SysServiceContractUsage(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if ((((object)(xsiType.Name) != (object)(this.id203_SysServiceContractUsage)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage sysServiceContractUsage = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage();
            bool[] paramsRead = new bool[1];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(sysServiceContractUsage)));
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return sysServiceContractUsage;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations25 = 0;
            int readerCount25 = base.ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((!paramsRead[0] 
                                && (((object)(Reader.LocalName) == (object)(this.id262_ServiceContractID)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // The child text is parsed as an int, so out-of-range or non-numeric text
                        // throws and ends the read.
                        sysServiceContractUsage.ServiceContractID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        UnknownNode(((object)(sysServiceContractUsage)), ":ServiceContractID");
                    }
                }
                else {
                    UnknownNode(((object)(sysServiceContractUsage)), ":ServiceContractID");
                }
                Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations25, ref readerCount25);
            }
            ReadEndElement();
            return sysServiceContractUsage;
        }
        
        /// <summary>
        /// Note that the text "XML" maps to the member Xml, so the text form differs in case from
        /// the member name; "Xml" itself is not accepted and throws.
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation Read100_ServiceMessageTypeValidation(string s) {
            switch (s) {
                case @"None":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.None;
                case @"NoValidation":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.NoValidation;
                case @"XML":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.Xml;
                case @"Empty":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.Empty;
                default:
                    throw CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation));
            }
        }
        
        /// <summary>
        /// Reads one event notification event type whose only child, Type, holds text that another
        /// method turns into a value.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType Read98_SysEventNotificationEventType(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if ((checkType && (xsiType != null))) {
                if ((((object)(xsiType.Name) != (object)(this.id204_SysEventNotificationEventType)) 
                            || ((object)(xsiType.Namespace) != (object)(this.id2_Item)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType sysEventNotificationEventType = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType();
            bool[] paramsRead = new bool[1];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(((object)(sysEventNotificationEventType)));
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return sysEventNotificationEventType;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations30 = 0;
            int readerCount30 = base.ReaderCount;
            while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if ((!paramsRead[0] 
                                && (((object)(Reader.LocalName) == (object)(this.id122_Type)) 
                                && ((object)(Reader.NamespaceURI) == (object)(this.id2_Item))))) {
                        // ReadElementString takes the child's text first, then
                        // Read97_EventNotificationEvent converts it; any exception it raises
                        // leaves this reader unfinished.
                        sysEventNotificationEventType.Type = this.Read97_EventNotificationEvent(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        UnknownNode(((object)(sysEventNotificationEventType)), ":Type");
                    }
                }
                else {
                    UnknownNode(((object)(sysEventNotificationEventType)), ":Type");
                }
                Reader.MoveToContent();
                base.CheckReaderCount(ref whileIterations30, ref readerCount30);
            }
            // Reached only after the loop hit the end tag or end of input; paramsRead[0] may still
            // be false, in which case Type keeps its constructor value.
            ReadEndElement();
            return sysEventNotificationEventType;
        }
    }
}
