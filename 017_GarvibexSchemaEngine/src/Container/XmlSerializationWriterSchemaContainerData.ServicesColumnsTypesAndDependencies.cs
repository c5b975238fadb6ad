/*
 * Serializes schema-element objects to XML: event notifications, service message types, services,
 * service contracts, XML schema collections, columns, parameters, file groups, types, schemas,
 * role members and three kinds of executable dependency. Each method runs the same steps. It
 * handles null, checks the exact runtime type unless an xsi:type attribute is requested, and opens
 * the element. It then writes the ReferencedFullTextIndexes list through Write133_SysEntry, writes
 * scalar children in a fixed order, writes any nested list through the sibling WriteNNN method for
 * its item type, and closes the element. Scalars become text through XmlConvert, the enum helpers
 * such as Write96_EventNotificationClass, or Write1_Object for object-typed values. All methods
 * share the base writer's output and its per-object tracking, so each start element must be
 * matched by its end element on the same object.
 */
namespace Garvibex.SchemaEngine.Container
{
    using System;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Collections;
    using System.Xml.Schema;
    using System.Diagnostics.CodeAnalysis;
    using System.Collections.Generic;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : XmlSerializationWriter    {        
        /// <summary>
        /// Writes one SysEventNotification as element n in namespace ns. A null o gives an xsi:nil
        /// element only when isNullable is true; with isNullable false the object leaves no trace
        /// in the output. When needType is false the runtime type must equal SysEventNotification
        /// exactly, so a derived instance throws instead of being written. When needType is true,
        /// no type check runs and the xsi:type attribute names the element's type instead.
        /// </summary>
        private void Write99_SysEventNotification(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification o, bool isNullable, bool needType) {
            if ((object)o == null) {
                // WriteNullTagLiteral writes an empty element carrying xsi:nil="true", so a null
                // value stays distinguishable from a missing element.
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // The check is skipped when needType is true. The element is then labelled by xsi:type
            // rather than guarded by an exact-type match.
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification)) throw CreateUnknownTypeException(o);
            }
            

            // Passing o lets the base writer record this object as in progress and report a
            // circular reference if it is reached again while nested inside itself.
            // WriteEndElement(o) at the end of the method releases it, so the two calls must stay
            // paired.
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type attribute must come right after the start tag and before any child
            // element, because an attribute cannot follow element content.
            if (needType) WriteXsiType(@"SysEventNotification", @"");
            {
                // A null list writes no wrapper at all, while an empty list writes an empty
                // ReferencedFullTextIndexes element. The two cases therefore stay distinct in the
                // output. The count is read through ICollection on each pass, and items go out in
                // list order.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Items are passed with isNullable true and needType false.
                        // Write133_SysEntry is therefore asked to emit a nil element for a null
                        // entry, which keeps list positions, and to write no xsi:type.
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // WriteElementString writes nothing for a null string, so a null Name leaves out the
            // Name element entirely, while an empty string still produces an empty element. Text
            // is escaped as needed.
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // XmlConvert.ToString formats the int without culture: 1234 becomes "1234" and -5
            // becomes "-5", with no group separators. That text needs no escaping, which is why
            // the raw writer is used.
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ObjectID)));
            // The enum value is turned into its text form by Write96_EventNotificationClass, and
            // the result is written as an ordinary string element.
            WriteElementString(@"ParentClass", @"", Write96_EventNotificationClass(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass)o.@ParentClass)));
            WriteElementStringRaw(@"ParentID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ParentID)));
            WriteElementString(@"ServiceName", @"", ((string)o.@ServiceName));
            WriteElementString(@"BrokerInstance", @"", ((string)o.@BrokerInstance));
            // CreatorSid is a byte array written as base64 text; for example, the bytes 1, 2, 3
            // become "AQID".
            WriteElementStringRaw(@"CreatorSid", @"", FromByteArrayBase64(((byte[])o.@CreatorSid)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            {
                // The event-type list is written after all scalar fields, so in the output it
                // follows PrincipalID. It uses the same null-versus-empty rule as
                // ReferencedFullTextIndexes. Each item goes to
                // Write98_SysEventNotificationEventType with isNullable true.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)o.@EventNotificationEventTypes);
                if (a != null) {
                    WriteStartElement(@"EventNotificationEventTypes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write98_SysEventNotificationEventType(@"SysEventNotificationEventType", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // Closing with o releases the in-progress mark set by the matching WriteStartElement.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysServiceMessageType. Null handling and the exact-type check follow the same
        /// rules as the other writers here. After the full-text index list come Name, two ids, the
        /// Validation enum and XmlCollectionID, in that order. This type has no nested list of its
        /// own.
        /// </summary>
        private void Write101_SysServiceMessageType(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text must match the XML type name expected for this element, and it is
            // written before any children.
            if (needType) WriteXsiType(@"SysServiceMessageType", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Each SysEntry is written with isNullable true, so a null list entry
                        // still occupies a position as a nil element.
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // MessageTypeID and PrincipalID are ints formatted with XmlConvert, so a value of 0 is
            // written as "0" rather than omitted.
            WriteElementStringRaw(@"MessageTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MessageTypeID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            // Validation is converted by Write100_ServiceMessageTypeValidation. A null result from
            // that helper would drop the element, because WriteElementString skips null.
            WriteElementString(@"Validation", @"", Write100_ServiceMessageTypeValidation(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation)o.@Validation)));
            // XmlCollectionID is always written, even when it is 0.
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@XmlCollectionID)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysService with its name, ids and a nested list of contract usages. If the type
        /// check fails it throws before any output is produced, so a rejected object leaves no
        /// partial element behind.
        /// </summary>
        private void Write103_SysService(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysService o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysService)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysService", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // The three ids are written in the order ServiceID, PrincipalID, ServiceQueueID, and
            // this order fixes the child order in the XML.
            WriteElementStringRaw(@"ServiceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ServiceID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            WriteElementStringRaw(@"ServiceQueueID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ServiceQueueID)));
            {
                // A null ServiceContractUsages list leaves out the wrapper, and an empty one
                // writes an empty wrapper.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)o.@ServiceContractUsages);
                if (a != null) {
                    WriteStartElement(@"ServiceContractUsages", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Each usage goes to Write102_SysServiceContractUsage under the element
                        // name SysServiceContractUsage, with isNullable true and no xsi:type.
                        Write102_SysServiceContractUsage(@"SysServiceContractUsage", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // Ends the service element; this must follow the usage list so that the list stays
            // nested inside it.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysServiceContract: the shared full-text index list, Name, ServiceContractID,
        /// PrincipalID, then the nested message usages. The null and exact-type rules match the
        /// other writers.
        /// </summary>
        private void Write105_SysServiceContract(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysServiceContract", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // The raw writer is used because XmlConvert output for an int holds only digits and a
            // minus sign.
            WriteElementStringRaw(@"ServiceContractID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ServiceContractID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            {
                // Message usages are wrapped in ServiceContractMessageUsages only when the list is
                // non-null.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)o.@ServiceContractMessageUsages);
                if (a != null) {
                    WriteStartElement(@"ServiceContractMessageUsages", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Each usage is handed to Write104_SysServiceContractMessageUsage with
                        // isNullable true. A null entry is passed on as null rather than skipped.
                        Write104_SysServiceContractMessageUsage(@"SysServiceContractMessageUsage", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // Closing with o pairs with the WriteStartElement(n, ns, o, ...) at the top of the
            // method.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysXmlSchemaCollection. Unlike most writers here, it emits the three ids before
        /// Name and then the Definition text. The order of these calls is the order of the child
        /// elements.
        /// </summary>
        private void Write109_SysXMLSchemaCollection(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text is spelled SysXMLSchemaCollection, which differs in case from the
            // class name SysXmlSchemaCollection. It is an XML name, not the class name, and
            // changing it changes the emitted type.
            if (needType) WriteXsiType(@"SysXMLSchemaCollection", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Full-text index entries are written one by one in list order, each with
                        // isNullable true.
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // XmlCollectionID, SchemaID and PrincipalID are always written, even when they are 0.
            // Only the string fields below can be omitted, when they are null.
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@XmlCollectionID)));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SchemaID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // Definition is written as escaped text, so characters such as < and & in it are
            // entity-encoded rather than breaking the XML.
            WriteElementString(@"Definition", @"", ((string)o.@Definition));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysColumn, the widest record here. It has int sizes and ids, boolean flags, two
        /// object-typed identity values, strings for collation, definition, encryption and masking,
        /// and two enums. Every scalar is written on every call except strings that are null, which
        /// are left out.
        /// </summary>
        private void Write110_SysColumn(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysColumn", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // ObjectID comes before Name here, unlike the event-notification writer, so the two
            // record types differ in child order.
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ObjectID)));
            WriteElementString(@"Name", @"", ((string)o.@Name));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ColumnID)));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@UserTypeID)));
            // MaxLength, Precision and Scale are plain ints; for example, a MaxLength of -1 is
            // written as "-1".
            WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MaxLength)));
            WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Precision)));
            WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Scale)));
            WriteElementString(@"CollationName", @"", ((string)o.@CollationName));
            // XmlConvert.ToString on a bool gives lowercase "true" or "false". For example,
            // IsNullable true writes <IsNullable>true</IsNullable>.
            WriteElementStringRaw(@"IsNullable", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsNullable)));
            WriteElementStringRaw(@"IsRowguidcol", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsRowguidcol)));
            WriteElementStringRaw(@"IsIdentity", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsIdentity)));
            // IdentitySeed and IdentityIncrement are typed as object, so Write1_Object decides how
            // to write them from the value at hand. isNullable false asks for no nil element.
            Write1_Object(@"IdentitySeed", @"", ((object)o.@IdentitySeed), false, false);
            Write1_Object(@"IdentityIncrement", @"", ((object)o.@IdentityIncrement), false, false);
            WriteElementStringRaw(@"IsComputed", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsComputed)));
            WriteElementStringRaw(@"IsFilestream", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsFilestream)));
            WriteElementStringRaw(@"IsXmlDocument", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsXmlDocument)));
            // XmlCollectionID, DefaultObjectID and RuleObjectID are ints and are written even when
            // they are 0.
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@XmlCollectionID)));
            WriteElementStringRaw(@"DefaultObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DefaultObjectID)));
            WriteElementStringRaw(@"RuleObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@RuleObjectID)));
            WriteElementStringRaw(@"IsPersisted", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsPersisted)));
            WriteElementStringRaw(@"IsSparse", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsSparse)));
            WriteElementStringRaw(@"IsColumnSet", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsColumnSet)));
            WriteElementStringRaw(@"IsIDNotForReplication", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsIDNotForReplication)));
            WriteElementString(@"Definition", @"", ((string)o.@Definition));
            // The encryption key database name and algorithm name are strings, so each is omitted
            // when null.
            WriteElementString(@"ColumnEncryptionKeyDatabaseName", @"", ((string)o.@ColumnEncryptionKeyDatabaseName));
            WriteElementStringRaw(@"ColumnEncryptionKeyId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ColumnEncryptionKeyId)));
            WriteElementString(@"EncryptionAlgorithmName", @"", ((string)o.@EncryptionAlgorithmName));
            // EncryptionType goes through Write129_EncryptionType and GeneratedAlwaysType through
            // Write130_GeneratedAlwaysType. Each returns the text written into its element.
            WriteElementString(@"EncryptionType", @"", Write129_EncryptionType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType)o.@EncryptionType)));
            WriteElementString(@"GeneratedAlwaysType", @"", Write130_GeneratedAlwaysType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType)o.@GeneratedAlwaysType)));
            WriteElementStringRaw(@"IsHidden", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsHidden)));
            WriteElementStringRaw(@"IsMasked", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsMasked)));
            // MaskingFunction is the last child. A null value leaves it out, and the element is
            // then closed directly after IsMasked.
            WriteElementString(@"MaskingFunction", @"", ((string)o.@MaskingFunction));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysParameter. Its fields largely mirror a column's, with output and cursor
        /// flags and an object-typed DefaultValue. It shares Write129_EncryptionType with the
        /// column writer for the encryption enum.
        /// </summary>
        private void Write111_SysParameter(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysParameter", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ObjectID)));
            // ParameterID sits between ObjectID and UserTypeID, and this order fixes the child
            // order.
            WriteElementStringRaw(@"ParameterID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ParameterID)));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@UserTypeID)));
            WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MaxLength)));
            WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Precision)));
            WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Scale)));
            WriteElementStringRaw(@"IsOutput", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsOutput)));
            WriteElementStringRaw(@"IsCursorRef", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsCursorRef)));
            // HasDefaultValue is written as "true" or "false" independently of DefaultValue below.
            // The flag appears even when DefaultValue is null.
            WriteElementStringRaw(@"HasDefaultValue", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@HasDefaultValue)));
            // DefaultValue is object-typed and goes through Write1_Object with isNullable false
            // and needType false.
            Write1_Object(@"DefaultValue", @"", ((object)o.@DefaultValue), false, false);
            WriteElementStringRaw(@"IsReadonly", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsReadonly)));
            WriteElementStringRaw(@"IsXmlDocument", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsXmlDocument)));
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@XmlCollectionID)));
            WriteElementString(@"ColumnEncryptionKeyDatabaseName", @"", ((string)o.@ColumnEncryptionKeyDatabaseName));
            WriteElementStringRaw(@"ColumnEncryptionKeyId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ColumnEncryptionKeyId)));
            WriteElementString(@"EncryptionAlgorithmName", @"", ((string)o.@EncryptionAlgorithmName));
            // The encryption enum is written through Write129_EncryptionType, the same helper the
            // column writer uses, so both records write this enum the same way.
            WriteElementString(@"EncryptionType", @"", Write129_EncryptionType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType)o.@EncryptionType)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysFileGroup: Name, DataSpaceID, the Type enum and two flags, after the shared
        /// full-text index list.
        /// </summary>
        private void Write112_SysFileGroup(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysFileGroup", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DataSpaceID)));
            // The element is named Type and holds the text from Write83_DataSpaceType.
            WriteElementString(@"Type", @"", Write83_DataSpaceType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType)o.@Type)));
            // IsDefault and IsReadOnly are written as lowercase "true" or "false".
            WriteElementStringRaw(@"IsDefault", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsDefault)));
            WriteElementStringRaw(@"IsReadOnly", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsReadOnly)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysType with name, ids, size fields, collation, flags and the table-type object
        /// id. Every int and bool is written unconditionally. Name and CollationName are left out
        /// when null.
        /// </summary>
        private void Write113_SysType(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysType o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysType)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysType", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            // SystemTypeID and UserTypeID are written as separate elements in that order.
            WriteElementStringRaw(@"SystemTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SystemTypeID)));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@UserTypeID)));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SchemaID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MaxLength)));
            WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Precision)));
            WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@Scale)));
            // A null CollationName leaves out the element, while an empty string writes an empty
            // one.
            WriteElementString(@"CollationName", @"", ((string)o.@CollationName));
            WriteElementStringRaw(@"IsNullable", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsNullable)));
            WriteElementStringRaw(@"IsUserDefined", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsUserDefined)));
            WriteElementStringRaw(@"DefaultObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DefaultObjectID)));
            WriteElementStringRaw(@"RuleObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@RuleObjectID)));
            WriteElementStringRaw(@"IsTableType", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsTableType)));
            // TypeTableObjectID is written even when IsTableType is false; the two are not tied
            // together here.
            WriteElementStringRaw(@"TypeTableObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@TypeTableObjectID)));
            WriteElementStringRaw(@"IsMemoryOptimized", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsMemoryOptimized)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysSchema: the shared full-text index list, then Name, SchemaID and
        /// PrincipalID.
        /// </summary>
        private void Write114_SysSchema(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSchema", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Entries are written in list order, and a null entry becomes a nil
                        // SysEntry element.
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementString(@"Name", @"", ((string)o.@Name));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SchemaID)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalID)));
            // Closing with o releases the object mark set when the element was opened.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysRoleMember. It has no Name element, only the member and role principal ids
        /// after the full-text index list.
        /// </summary>
        private void Write115_SysRoleMember(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysRoleMember", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // The member id comes before the role id, and a reader of this XML sees them in that
            // order.
            WriteElementStringRaw(@"MemberPrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MemberPrincipalID)));
            WriteElementStringRaw(@"RolePrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@RolePrincipalID)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysExecutableDependency as a pair of ids, ReferencingID then ReferencedID,
        /// after the shared full-text index list.
        /// </summary>
        private void Write116_SysExecutableDependency(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysExecutableDependency", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // Both ids are ints, so they are always written; for example, 7 and 12 become "7" and
            // "12".
            WriteElementStringRaw(@"ReferencingID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencingID)));
            WriteElementStringRaw(@"ReferencedID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencedID)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysExecutableXmlCollectionDependency with the same two-id body as the
        /// executable-dependency writer. Its type check, though, accepts only this exact class.
        /// </summary>
        private void Write117_Item(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text uses SysExecutableXMLCollectionDependency, with uppercase XML,
            // which differs in case from the class name. It is the XML name written to the output.
            if (needType) WriteXsiType(@"SysExecutableXMLCollectionDependency", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            // ReferencingID and ReferencedID are written in the same order as in the
            // executable-dependency writer.
            WriteElementStringRaw(@"ReferencingID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencingID)));
            WriteElementStringRaw(@"ReferencedID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencedID)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysExecutableColumnDependency. This is the executable-dependency body plus a
        /// third id, ReferencedColumnID.
        /// </summary>
        private void Write118_SysExecutableColumnDependency(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency)) throw CreateUnknownTypeException(o);
            }
            

            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysExecutableColumnDependency", @"");
            {
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = (System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.@ReferencedFullTextIndexes);
                if (a != null) {
                    WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                    for (int ia = 0; ia < ((ICollection)a).Count; ia++) {
                        // Each SysEntry is written with isNullable true and without xsi:type, like
                        // every other full-text index list in these writers.
                        Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteElementStringRaw(@"ReferencingID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencingID)));
            WriteElementStringRaw(@"ReferencedID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencedID)));
            // ReferencedColumnID follows the two object ids and is always written, even when it is
            // 0.
            WriteElementStringRaw(@"ReferencedColumnID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ReferencedColumnID)));
            // Closing with o completes the start and end pair for this object.
            WriteEndElement(o);
        }
    }
}
