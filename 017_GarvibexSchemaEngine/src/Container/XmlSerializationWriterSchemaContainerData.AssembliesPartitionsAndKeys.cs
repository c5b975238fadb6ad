/*
 * Turns one in-memory schema object at a time into an XML element through the
 * XmlSerializationWriter base class, whose underlying XmlWriter is the only state these methods
 * share. Every method here follows one shape: a null object becomes either an xsi:nil element or
 * nothing, the runtime type is checked, the start tag is opened, an optional xsi:type attribute is
 * added, the ReferencedFullTextIndexes list is written, then the scalar properties in a fixed
 * order, and finally the tag is closed. Nested lists and enum properties are handed to other
 * WriteNN helpers of the same class, and control returns from them before the parent element is
 * closed. The order of calls inside each method is the order of child elements in the output.
 */
namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Xml;
    using System.Diagnostics.CodeAnalysis;
    using System.Collections;
    using System.Xml.Serialization;

    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Writes a SysAssemblyFile as element n in namespace ns. isNullable decides what a null
        /// object produces, and needType decides whether a derived runtime type is allowed and
        /// whether xsi:type is emitted. For example, an object with an empty
        /// ReferencedFullTextIndexes list, AssemblyID 7, Name "a&lt;b" and FileID 1 comes out as an
        /// element holding an empty ReferencedFullTextIndexes element, then AssemblyID 7, Name
        /// a&amp;lt;b, FileID 1 and the Content bytes as base64, in that order.
        /// </summary>
        private void Write72_SysAssemblyFile(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile o, bool isNullable, bool needType) {
            // A null object writes an element named n carrying xsi:nil="true" when isNullable is
            // true, and writes nothing at all when it is false. Either way the method returns
            // before any property is read, so every cast of o below works on a non-null object.
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // When needType is false the runtime type must be exactly SysAssemblyFile; a subclass
            // instance makes the method throw the exception built by CreateUnknownTypeException
            // before any tag is opened. When needType is true this check is skipped and the type
            // is named through xsi:type instead.
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile))) throw CreateUnknownTypeException(o);
            // Passing o lets the base class record the object as in use, so a path that leads back
            // to it is reported as a circular reference. The matching WriteEndElement(o) at the
            // end releases it, so the two calls must stay paired on every path that opens the tag.
            WriteStartElement(n, ns, o, false, null);
            // xsi:type is written with the local name SysAssemblyFile and an empty namespace, so a
            // reader expecting a base type can tell which concrete class this element holds.
            if (needType) WriteXsiType(@"SysAssemblyFile", @"");
            {
                // The list is read once into a and indexed from that local, so the property getter
                // runs only once for the whole loop.
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)o).ReferencedFullTextIndexes;
                // A null list writes no ReferencedFullTextIndexes element at all, while an empty
                // list writes an empty wrapper element, so the two cases stay distinguishable in
                // the XML.
                if (a != null) {
                    {
                        // The wrapper is opened without an object, so it is closed by the plain
                        // WriteEndElement below rather than the overload that releases a tracked
                        // object.
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        // Each entry becomes a child named SysEntry; isNullable true and needType
                        // false are passed on, and a null entry in the list is handed to
                        // Write133_SysEntry as it is.
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                // Numbers are formatted by XmlConvert with invariant culture and written raw
                // because digits and a minus sign need no escaping; an AssemblyID of -3 becomes
                // the text -3 inside an AssemblyID element.
                WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)o).AssemblyID));
                // Text goes through WriteElementString, which escapes markup characters; a null
                // Name writes no Name element, so an absent element and an empty one mean
                // different things.
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)o).Name);
                WriteElementStringRaw(@"FileID", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)o).FileID));
                // The Content bytes are emitted as base64 text through the base class's byte-array
                // path, which keeps arbitrary binary data valid inside an XML element.
                WriteElementStringRaw(@"Content", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)o).Content));
            }
            // Closes the element and removes o from the in-use set it joined at the start tag.
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysBrokerPriority with the same null, type and list handling as
        /// Write72_SysAssemblyFile, followed by six scalars. PriorityID and ServiceContractID go
        /// out as Int32 and Priority as a byte, so a Priority of 10 is written as the text 10,
        /// while Name and RemoteServiceName are escaped and dropped when null.
        /// </summary>
        private void Write73_SysBrokerPriority(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysBrokerPriority", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementStringRaw(@"PriorityID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).PriorityID));
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).Name);
                WriteElementStringRaw(@"ServiceContractID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).ServiceContractID));
                // LocalServiceID is passed without a cast, so the XmlConvert.ToString overload
                // used is the one matching the property's own declared type.
                WriteElementStringRaw(@"LocalServiceID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).LocalServiceID));
                WriteElementString(@"RemoteServiceName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).RemoteServiceName);
                WriteElementStringRaw(@"Priority", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)o).Priority));
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysRoute: the shared list, then Name, RouteID, PrincipalID, RemoteServiceName,
        /// BrokerInstance, Lifetime, Address and MirrorAddress in that order. Five of these are
        /// strings, each escaped and each omitted when null, so a route with a null MirrorAddress
        /// ends after the Address element.
        /// </summary>
        private void Write74_SysRoute(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysRoute", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).Name);
                WriteElementStringRaw(@"RouteID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).RouteID));
                // PrincipalID has no cast, so its text comes from whichever XmlConvert.ToString
                // overload fits the property's type.
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).PrincipalID));
                WriteElementString(@"RemoteServiceName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).RemoteServiceName);
                WriteElementString(@"BrokerInstance", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).BrokerInstance);
                // FromDateTime formats the value as an XML Schema dateTime string, so the text
                // does not depend on the current culture of the machine doing the writing.
                WriteElementStringRaw(@"Lifetime", @"", System.Xml.Serialization.XmlSerializationWriter.FromDateTime(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).Lifetime));
                WriteElementString(@"Address", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).Address);
                WriteElementString(@"MirrorAddress", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)o).MirrorAddress);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysRemoteServiceBinding with the same framing as Write72_SysAssemblyFile. The
        /// two principal identifiers are written without a cast and RemoteServiceBindingID as
        /// Int32; IsAnonymousOn is the only Boolean, and Name and RemoteServiceName are the escaped
        /// strings.
        /// </summary>
        private void Write75_SysRemoteServiceBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysRemoteServiceBinding", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).Name);
                WriteElementStringRaw(@"RemoteServiceBindingID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).RemoteServiceBindingID));
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).PrincipalID));
                WriteElementString(@"RemoteServiceName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).RemoteServiceName);
                WriteElementStringRaw(@"RemotePrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).RemotePrincipalID));
                // XmlConvert writes booleans as lowercase true or false, the xs:boolean form,
                // rather than the capitalised True and False that bool.ToString produces.
                WriteElementStringRaw(@"IsAnonymousOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)o).IsAnonymousOn));
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysPlanGuide. Besides the shared list it emits nine children, among them the
        /// free-text QueryText, ScopeBatch, Parameters and Hints, which pass through escaping so
        /// characters such as &lt; or &amp; inside query text become entity references. The
        /// ScopeType enum is turned into text by a separate helper before being written.
        /// </summary>
        private void Write77_SysPlanGuide(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysPlanGuide", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementStringRaw(@"PlanGuideID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).PlanGuideID));
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).Name);
                // IsDisabled is cast to Boolean, so it always appears as true or false in the
                // output.
                WriteElementStringRaw(@"IsDisabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).IsDisabled));
                WriteElementString(@"QueryText", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).QueryText);
                // Write76_PlanGuideScopeType converts the enum value to text, and the result is
                // then escaped like any other string; this element sits between QueryText and
                // ScopeObjectID in the child order.
                WriteElementString(@"ScopeType", @"", Write76_PlanGuideScopeType(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).ScopeType));
                WriteElementStringRaw(@"ScopeObjectID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).ScopeObjectID));
                WriteElementString(@"ScopeBatch", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).ScopeBatch);
                WriteElementString(@"Parameters", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).Parameters);
                WriteElementString(@"Hints", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)o).Hints);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysAssemblyType, the widest record here with twenty scalar children after the
        /// shared list. Their widths are fixed by the casts: SystemTypeID, Precision and Scale as
        /// bytes, MaxLength as Int16, most identifiers as Int32, and three flags as Boolean; a
        /// MaxLength of -1 is written as the text -1.
        /// </summary>
        private void Write80_SysAssemblyType(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAssemblyType", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).Name);
                WriteElementStringRaw(@"SystemTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).SystemTypeID));
                WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).UserTypeID));
                WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).SchemaID));
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).PrincipalID));
                // MaxLength is cast to Int16 here but to Int32 in Write82_SysPartitionFunction, so
                // the cast picks a different XmlConvert.ToString overload in each method.
                WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int16)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).MaxLength));
                WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).Precision));
                WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).Scale));
                WriteElementString(@"CollationName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).CollationName);
                WriteElementStringRaw(@"IsNullable", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).IsNullable));
                WriteElementStringRaw(@"IsUserDefined", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).IsUserDefined));
                WriteElementStringRaw(@"IsAssemblyType", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).IsAssemblyType));
                WriteElementStringRaw(@"DefaultObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).DefaultObjectID));
                WriteElementStringRaw(@"RuleObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).RuleObjectID));
                // The element is named AssemblyID while the value comes from the AssemblyId
                // property; only the element name appears in the XML, and it matches the
                // AssemblyID element written by Write72_SysAssemblyFile.
                WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).AssemblyId));
                WriteElementString(@"AssemblyClass", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).AssemblyClass);
                // IsBinaryOrdered and IsFixedLength, like PrincipalID above, carry no cast, so
                // their text is produced by the overload matching each property's declared type.
                WriteElementStringRaw(@"IsBinaryOrdered", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).IsBinaryOrdered));
                WriteElementStringRaw(@"IsFixedLength", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).IsFixedLength));
                WriteElementString(@"ProgID", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).ProgID);
                WriteElementString(@"AssemblyQualifiedName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)o).AssemblyQualifiedName);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysPartitionFunction in two list stages: the shared ReferencedFullTextIndexes
        /// list first, then ten scalars, then a PartitionFunctionBoundaryValues wrapper holding one
        /// SysPartitionFunctionBoundaryValue element per boundary. For a function with three
        /// boundaries the output ends with a wrapper containing three such children, each produced
        /// by Write81_Item.
        /// </summary>
        private void Write82_SysPartitionFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysPartitionFunction", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).Name);
                WriteElementStringRaw(@"FunctionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).FunctionID));
                // Type is already a string here and is written escaped, unlike the Type of
                // Write85_SysPartitionScheme, which goes through an enum helper first.
                WriteElementString(@"Type", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).Type);
                WriteElementStringRaw(@"BoundaryValueOnRight", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).BoundaryValueOnRight));
                WriteElementStringRaw(@"SystemTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).SystemTypeID));
                WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).MaxLength));
                WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).Precision));
                WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).Scale));
                WriteElementString(@"CollationName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).CollationName);
                // UserTypeID carries no cast, unlike SystemTypeID and MaxLength above, so its
                // formatting follows the property's declared type.
                WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).UserTypeID));
                {
                    // The boundary list has its own block and its own variable f, keeping it apart
                    // from the list a above; as with a, a null list omits the wrapper and an empty
                    // one writes it with no children.
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue> f = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)o).PartitionFunctionBoundaryValues;
                    if (f != null) {
                        {
                            WriteStartElement(@"PartitionFunctionBoundaryValues", @"", null, false);
                            for (int ia = 0; ia < ((global::System.Collections.ICollection)f).Count; ia++) {
                                // Each boundary is written through Write81_Item under the element
                                // name SysPartitionFunctionBoundaryValue, with isNullable true and
                                // needType false.
                                Write81_Item(@"SysPartitionFunctionBoundaryValue", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)f[ia]), true, false);
                            }
                            WriteEndElement();
                        }
                    }
                }
            }
            // The partition function element is closed only after the boundary wrapper, so the
            // boundary values end up as its children rather than as siblings.
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysPartitionScheme: the shared list, five scalars, then a
        /// PartitionSchemeDestinations wrapper whose children are written by
        /// Write84_SysPartitionSchemeDestination. It follows the same two-list layout as
        /// Write82_SysPartitionFunction, with FunctionID placed before the destination list in the
        /// output.
        /// </summary>
        private void Write85_SysPartitionScheme(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysPartitionScheme", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).Name);
                WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).DataSpaceID));
                // Type is an enum turned into text by Write83_DataSpaceType and then escaped by
                // WriteElementString.
                WriteElementString(@"Type", @"", Write83_DataSpaceType(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).Type));
                WriteElementStringRaw(@"IsDefault", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).IsDefault));
                WriteElementStringRaw(@"FunctionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).FunctionID));
                {
                    // A null destination list leaves out the PartitionSchemeDestinations element;
                    // an empty one writes the wrapper with no children.
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination> f = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)o).PartitionSchemeDestinations;
                    if (f != null) {
                        {
                            WriteStartElement(@"PartitionSchemeDestinations", @"", null, false);
                            for (int ia = 0; ia < ((global::System.Collections.ICollection)f).Count; ia++) {
                                // Each destination is written as a SysPartitionSchemeDestination
                                // element, again with isNullable true and needType false.
                                Write84_SysPartitionSchemeDestination(@"SysPartitionSchemeDestination", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)f[ia]), true, false);
                            }
                            WriteEndElement();
                        }
                    }
                }
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysFullTextCatalog: the shared list, then eight scalars. IsDefault and
        /// IsAccentSensitivityOn become true or false, FileID a byte value such as 2, and Path is
        /// escaped text that is left out when null.
        /// </summary>
        private void Write86_SysFullTextCatalog(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysFullTextCatalog", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                // The element name keeps the FulltextCatalogID spelling with a lowercase t, and a
                // reader must match it exactly because XML names are case-sensitive.
                WriteElementStringRaw(@"FulltextCatalogID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).FulltextCatalogID));
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).Name);
                WriteElementString(@"Path", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).Path);
                WriteElementStringRaw(@"IsDefault", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).IsDefault));
                WriteElementStringRaw(@"IsAccentSensitivityOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).IsAccentSensitivityOn));
                WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).DataSpaceID));
                WriteElementStringRaw(@"FileID", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).FileID));
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)o).PrincipalID));
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysDatabase, the smallest record here: after the shared list it has only Name,
        /// so an object whose list and Name are both null produces an element with no children.
        /// </summary>
        private void Write87_SysDatabase(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysDatabase", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)o).Name);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysFullTextStopList: the shared list, StoplistID, Name and PrincipalID, then a
        /// FullTextStopWords wrapper holding one SysFullTextStopWord element per word, each written
        /// by Write88_SysFullTextStopWord. A stop list with two words yields two children under
        /// that wrapper.
        /// </summary>
        private void Write89_SysFullTextStopList(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysFullTextStopList", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementStringRaw(@"StoplistID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)o).StoplistID));
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)o).Name);
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)o).PrincipalID));
                {
                    // Same null-versus-empty rule as the other lists: a null FullTextStopWords
                    // omits the wrapper, an empty one writes it with no children.
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord> f = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)o).FullTextStopWords;
                    if (f != null) {
                        {
                            WriteStartElement(@"FullTextStopWords", @"", null, false);
                            for (int ia = 0; ia < ((global::System.Collections.ICollection)f).Count; ia++) {
                                Write88_SysFullTextStopWord(@"SysFullTextStopWord", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)f[ia]), true, false);
                            }
                            WriteEndElement();
                        }
                    }
                }
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysAsymmetricKey with eleven scalars after the shared list. Thumbprint, Sid and
        /// PublicKey are byte arrays and go out as base64; PrivateKeyEncryptionType and Algorithm
        /// are enums rendered by their own helpers; Name, StringSid and AttestedBy are escaped
        /// text.
        /// </summary>
        private void Write92_SysAsymmetricKey(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAsymmetricKey", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).Name);
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).PrincipalID));
                WriteElementStringRaw(@"AsymmetricKeyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).AsymmetricKeyID));
                // Write90_PrivateKeyEncryptionType is also used by Write93_SysCertificate, so key
                // and certificate elements render this enum with the same text.
                WriteElementString(@"PrivateKeyEncryptionType", @"", Write90_PrivateKeyEncryptionType(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).PrivateKeyEncryptionType));
                // Base64 expands every 3 bytes into 4 characters, so a 3-byte thumbprint becomes 4
                // base64 characters and a 20-byte one becomes 28 with padding.
                WriteElementStringRaw(@"Thumbprint", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).Thumbprint));
                WriteElementString(@"Algorithm", @"", Write91_AsymmetricKeyAlgorithm(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).Algorithm));
                // KeyLength is cast to Int32, so a 2048-bit key is written as the text 2048.
                WriteElementStringRaw(@"KeyLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).KeyLength));
                WriteElementStringRaw(@"Sid", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).Sid));
                WriteElementString(@"StringSid", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).StringSid);
                WriteElementStringRaw(@"PublicKey", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).PublicKey));
                WriteElementString(@"AttestedBy", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)o).AttestedBy);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysCertificate: the shared list, then fourteen scalars mixing escaped strings
        /// such as IssuerName, CertSerialNumber, Subject, StringSid and AttestedBy, base64 byte
        /// arrays for Sid and Thumbprint, and two dates.
        /// </summary>
        private void Write93_SysCertificate(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysCertificate", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).Name);
                WriteElementStringRaw(@"CertificateID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).CertificateID));
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).PrincipalID));
                WriteElementString(@"PrivateKeyEncryptionType", @"", Write90_PrivateKeyEncryptionType(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).PrivateKeyEncryptionType));
                // IsActiveForBeginDialog has no cast, so its text follows the overload for the
                // property's declared type.
                WriteElementStringRaw(@"IsActiveForBeginDialog", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).IsActiveForBeginDialog));
                WriteElementString(@"IssuerName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).IssuerName);
                WriteElementString(@"CertSerialNumber", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).CertSerialNumber);
                WriteElementStringRaw(@"Sid", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).Sid));
                WriteElementString(@"StringSid", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).StringSid);
                WriteElementString(@"Subject", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).Subject);
                // ExpiryDate is written before StartDate; the child order follows these calls, not
                // the dates' meaning, and both use the XML Schema dateTime format of FromDateTime.
                WriteElementStringRaw(@"ExpiryDate", @"", System.Xml.Serialization.XmlSerializationWriter.FromDateTime(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).ExpiryDate));
                WriteElementStringRaw(@"StartDate", @"", System.Xml.Serialization.XmlSerializationWriter.FromDateTime(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).StartDate));
                WriteElementStringRaw(@"Thumbprint", @"", System.Xml.Serialization.XmlSerializationWriter.FromByteArrayBase64(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).Thumbprint));
                WriteElementString(@"AttestedBy", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)o).AttestedBy);
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a SysSymmetricKey: the shared list, then Name, PrincipalID, SymmetricKeyID,
        /// KeyLength, KeyAlgorithm and KeyGuid. A KeyLength of 256 is written as the text 256, and
        /// KeyAlgorithm is rendered by Write94_SymmetricKeyAlgorithm and escaped.
        /// </summary>
        private void Write95_SysSymmetricKey(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && !(o.GetType() == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSymmetricKey", @"");
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).ReferencedFullTextIndexes;
                if (a != null) {
                    {
                        WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                        }
                        WriteEndElement();
                    }
                }
                WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).Name);
                WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).PrincipalID));
                WriteElementStringRaw(@"SymmetricKeyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).SymmetricKeyID));
                WriteElementStringRaw(@"KeyLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).KeyLength));
                WriteElementString(@"KeyAlgorithm", @"", Write94_SymmetricKeyAlgorithm(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).KeyAlgorithm));
                // XmlConvert.ToString on a Guid gives the 36-character hyphenated form of 32 hex
                // digits, which needs no escaping and is therefore written raw.
                WriteElementStringRaw(@"KeyGuid", @"", System.Xml.XmlConvert.ToString((global::System.Guid)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)o).KeyGuid));
            }
            WriteEndElement(o);
        }
    }
}
