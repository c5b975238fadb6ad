/*
 * Writes schema element objects out as XML on top of XmlSerializationWriter, with one private
 * writer per concrete type. Each writer handles a null object first, then either checks the
 * runtime type exactly or, when needType is set, writes an xsi:type attribute instead. It then
 * writes a start element, a ReferencedFullTextIndexes wrapper of SysEntry children, the type's own
 * fields in a fixed order, and the end element. Write3_SysSubEntry is the entry point for the
 * sub-entry family: it compares the runtime type against a list of concrete types and forwards to
 * the matching writer with needType set. Start and end calls must stay paired, because the object
 * given to WriteStartElement is the one closed by WriteEndElement(o).
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;

    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// Writes one SysDatabaseEntry as element n in namespace ns; isNullable decides what a null
        /// object produces, and needType chooses between an exact-type check and an xsi:type
        /// attribute.
        /// </summary>
        private void Write120_SysDatabaseEntry(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry o, bool isNullable, bool needType)
        {
            // A null object never reaches the property reads below. With isNullable true an empty
            // element marked xsi:nil is written, otherwise nothing at all, so a null property
            // simply vanishes from the output.
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Without needType the runtime type must equal SysDatabaseEntry exactly. A derived
            // instance fails this test, and CreateUnknownTypeException builds the exception that
            // stops the write, because this method knows only this type's fields.
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry))
                {
                }
                else {
                    // The exception is thrown before WriteStartElement, so a rejected object
                    // leaves no partly written element behind.
                    throw CreateUnknownTypeException(o);
                }
            }
            // Opens element n with no forced prefix and no extra xmlns declaration. Passing o here
            // pairs with WriteEndElement(o) at the end, so the base writer sees the same object
            // open and close around its children.
            WriteStartElement(n, ns, o, false, null);
            // The type name goes out with an empty namespace, matching the empty namespace used
            // for every child element in this file.
            if (needType) WriteXsiType(@"SysDatabaseEntry", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)o).ReferencedFullTextIndexes;
            // A null list writes no wrapper at all, while an empty list still writes an empty
            // ReferencedFullTextIndexes element. For example, three entries give one wrapper
            // holding three SysEntry children in list order.
            if (a1 != null)
            {
                // The wrapper carries no object, so it is closed with the parameterless
                // WriteEndElement rather than WriteEndElement(o).
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                // Count is read from the list on each pass, so the loop walks indices 0 to
                // Count-1. Each child is written under the fixed name SysEntry with isNullable
                // true and needType false, which leaves null and subtype handling to
                // Write133_SysEntry.
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // WriteElementString writes no element for a null Name. DatabaseID is an Int32, so it
            // is always written, as an invariant-culture number such as 7 or -1.
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)o).Name);
            WriteElementStringRaw(@"DatabaseID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)o).DatabaseID));
            // Closes element n; this must follow all child writes, or the fields would land
            // outside the entry.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Uses the same null, type and header handling as the database entry writer above,
        /// followed by a long flat list of database settings, each written as one child element in
        /// a fixed order.
        /// </summary>
        private void Write121_SysDatabaseProperty(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysDatabaseProperty", @"");
            // The ReferencedFullTextIndexes block matches the one in every other writer here and
            // is always the first child after the optional xsi:type.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // Numeric settings such as SnapshotIsolationState, RecoveryModel and PageVerifyOption
            // are cast to Int32 before conversion, so the XML holds the number, for example 1,
            // rather than any name the property type may carry.
            WriteElementStringRaw(@"DatabaseID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).DatabaseID));
            // DatabaseName is the only text field in this writer, so it alone can be dropped from
            // the output when null; every other child here is a value type and is always present.
            WriteElementString(@"DatabaseName", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).DatabaseName);
            WriteElementStringRaw(@"SnapshotIsolationState", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).SnapshotIsolationState));
            // Boolean flags go through XmlConvert.ToString, which gives the lowercase literals
            // true and false whatever the culture. WriteElementStringRaw writes that text without
            // escaping, which holds up because those literals contain no markup characters.
            WriteElementStringRaw(@"IsReadCommittedSnapshotOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsReadCommittedSnapshotOn));
            WriteElementStringRaw(@"RecoveryModel", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).RecoveryModel));
            WriteElementStringRaw(@"PageVerifyOption", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).PageVerifyOption));
            WriteElementStringRaw(@"IsAutoCloseOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAutoCloseOn));
            WriteElementStringRaw(@"IsAutoShrinkOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAutoShrinkOn));
            WriteElementStringRaw(@"IsAutoCreateStatsOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAutoCreateStatsOn));
            WriteElementStringRaw(@"IsAutoUpdateStatsOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAutoUpdateStatsOn));
            WriteElementStringRaw(@"IsAutoUpdateStatsAsyncOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAutoUpdateStatsAsyncOn));
            WriteElementStringRaw(@"IsAnsiNullDefaultOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAnsiNullDefaultOn));
            WriteElementStringRaw(@"IsAnsiNullsOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAnsiNullsOn));
            WriteElementStringRaw(@"IsAnsiPaddingOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAnsiPaddingOn));
            WriteElementStringRaw(@"IsAnsiWarningsOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsAnsiWarningsOn));
            WriteElementStringRaw(@"IsArithabortOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsArithabortOn));
            WriteElementStringRaw(@"IsConcatNullYieldsNullOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsConcatNullYieldsNullOn));
            WriteElementStringRaw(@"IsNumericRoundabortOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsNumericRoundabortOn));
            WriteElementStringRaw(@"IsQuotedIdentifierOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsQuotedIdentifierOn));
            WriteElementStringRaw(@"IsRecursiveTriggersOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsRecursiveTriggersOn));
            WriteElementStringRaw(@"IsCursorCloseOnCommitOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsCursorCloseOnCommitOn));
            WriteElementStringRaw(@"IsLocalCursorDefault", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsLocalCursorDefault));
            WriteElementStringRaw(@"IsTrustworthyOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsTrustworthyOn));
            WriteElementStringRaw(@"IsDbChainingOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsDbChainingOn));
            WriteElementStringRaw(@"IsParameterizationForced", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsParameterizationForced));
            WriteElementStringRaw(@"IsBrokerEnabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsBrokerEnabled));
            WriteElementStringRaw(@"IsDateCorrelationOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsDateCorrelationOn));
            WriteElementStringRaw(@"IsHonorBrokerPriorityOn", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)o).IsHonorBrokerPriorityOn));
            // Every flag above is written unconditionally, so a settings element always carries
            // all of them, even when they hold false.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a full-text property list: the usual header and ReferencedFullTextIndexes block,
        /// three scalar fields, then a second nested collection of list entries.
        /// </summary>
        private void Write124_SysFullTextPropertyList(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            // When needType is true the exact-type check above was skipped, so the xsi:type
            // attribute is the only record of the concrete type in the output.
            if (needType) WriteXsiType(@"SysFullTextPropertyList", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // PropertyListID is converted as Int64 while PrincipalID uses Int32, so a value above
            // 2147483647 can appear only in the first.
            WriteElementStringRaw(@"PropertyListID", @"", System.Xml.XmlConvert.ToString((global::System.Int64)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)o).PropertyListID));
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)o).Name);
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)o).PrincipalID));
            // Unlike the first list, FullTextPropertyListEntrys needs no cast, because the
            // property already has the element type that Write123_SysFullTextPropertyListEntry
            // takes.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> a2 = ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)o).FullTextPropertyListEntrys;
            // Follows the same null-versus-empty rule as the first collection: null omits
            // FullTextPropertyListEntrys, and an empty list leaves an empty wrapper. The loop can
            // reuse the name ia because the first loop's variable is out of scope.
            if (a2 != null)
            {
                WriteStartElement(@"FullTextPropertyListEntrys", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a2).Count; ia++)
                {
                    // Each child is named SysFullTextPropertyListEntry and written with needType
                    // false, so that writer applies its own exact type check to every entry.
                    Write123_SysFullTextPropertyListEntry(@"SysFullTextPropertyListEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry)a2[ia]), true, false);
                }
                WriteEndElement();
            }
            // The nested wrapper is closed before this call, which keeps both collections inside
            // the property list element.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysComment: header, ReferencedFullTextIndexes block, then an object id, the
        /// text and an encryption flag.
        /// </summary>
        private void Write125_SysComment(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysComment", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // The element name ObjectID is fixed here apart from the property name ObjectId, so
            // the output name does not follow a property rename and must be changed by hand if
            // needed.
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)o).ObjectId));
            // Text goes through WriteElementString, which escapes characters such as < and & and
            // skips the element entirely when Text is null.
            WriteElementString(@"Text", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)o).Text);
            // IsEncrypted is always written, whether or not Text was present.
            WriteElementStringRaw(@"IsEncrypted", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)o).IsEncrypted));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// SysCollation carries only the shared reference list and a Name, so its output holds at
        /// most two child elements.
        /// </summary>
        private void Write126_SysCollation(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysCollation", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // A null Name leaves the collation element with nothing but the optional
            // ReferencedFullTextIndexes wrapper.
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation)o).Name);
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a linked server: ServerID always, then Name and DataSource, each of which is
        /// omitted when null.
        /// </summary>
        private void Write127_SysLinkedServer(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysLinkedServer", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            // ServerID comes before the text fields here, unlike the database entry writer where
            // Name leads; each writer has its own order, and changing it changes the XML produced.
            WriteElementStringRaw(@"ServerID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)o).ServerID));
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)o).Name);
            // DataSource follows Name; when both are null, only ServerID and the optional
            // reference list remain.
            WriteElementString(@"DataSource", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)o).DataSource);
            WriteEndElement(o);
        }
        
        /// <summary>
        /// SysServerPrincipal produces the same shape as the collation writer: optional xsi:type,
        /// the reference list and Name.
        /// </summary>
        private void Write128_SysServerPrincipal(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysServerPrincipal", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal)o).Name);
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a system procedure parameter with identifiers, size and type facets, flags and a
        /// default value. The field sequence matches Write132_Item exactly, so the two outputs
        /// differ only in the element name and the xsi:type.
        /// </summary>
        private void Write131_SysSystemProcedureParameter(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type name SysSystemProcedureParameter is what tells this element apart from
            // the user parameter variant written by Write132_Item.
            if (needType) WriteXsiType(@"SysSystemProcedureParameter", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).Name);
            // ObjectID, ParameterID and UserTypeID are all Int32 conversions. A ParameterID of 0
            // is written as 0, not omitted, because value types never hit the null skip.
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).ObjectID));
            WriteElementStringRaw(@"ParameterID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).ParameterID));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).UserTypeID));
            // MaxLength, Precision and Scale are likewise cast to Int32, so Precision 18 and Scale
            // 2 appear as the texts 18 and 2.
            WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).MaxLength));
            WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).Precision));
            WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).Scale));
            WriteElementStringRaw(@"IsOutput", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).IsOutput));
            WriteElementStringRaw(@"IsCursorRef", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).IsCursorRef));
            WriteElementStringRaw(@"HasDefaultValue", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).HasDefaultValue));
            // DefaultValue is handed to Write1_Object under the name DefaultValue with isNullable
            // and needType both false, which places it between HasDefaultValue and IsReadonly.
            Write1_Object(@"DefaultValue", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).DefaultValue, false, false);
            WriteElementStringRaw(@"IsReadonly", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).IsReadonly));
            WriteElementStringRaw(@"IsXmlDocument", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).IsXmlDocument));
            // XmlCollectionID is the last child and is written even when IsXmlDocument is false.
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)o).XmlCollectionID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysUserSystemProcedureParameter with the same child list as
        /// Write131_SysSystemProcedureParameter. The two methods stay separate because each checks
        /// for its own exact type and writes its own xsi:type name.
        /// </summary>
        private void Write132_Item(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType)
            {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter))
                {
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            // This xsi:type name is the one place where the user parameter's output differs from a
            // plain system procedure parameter.
            if (needType) WriteXsiType(@"SysUserSystemProcedureParameter", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).ReferencedFullTextIndexes;
            if (a1 != null)
            {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)a1).Count; ia++)
                {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a1[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).ObjectID));
            WriteElementStringRaw(@"ParameterID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).ParameterID));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).UserTypeID));
            WriteElementStringRaw(@"MaxLength", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).MaxLength));
            WriteElementStringRaw(@"Precision", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).Precision));
            WriteElementStringRaw(@"Scale", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).Scale));
            WriteElementStringRaw(@"IsOutput", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).IsOutput));
            WriteElementStringRaw(@"IsCursorRef", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).IsCursorRef));
            WriteElementStringRaw(@"HasDefaultValue", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).HasDefaultValue));
            // As in the other parameter writer, DefaultValue goes through Write1_Object, so a
            // change to how defaults are written must be made in both methods to keep the two
            // outputs alike.
            Write1_Object(@"DefaultValue", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).DefaultValue, false, false);
            WriteElementStringRaw(@"IsReadonly", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).IsReadonly));
            WriteElementStringRaw(@"IsXmlDocument", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).IsXmlDocument));
            WriteElementStringRaw(@"XmlCollectionID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)o).XmlCollectionID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Sends a SysSubEntry to the writer for its concrete runtime type, so that a caller
        /// holding only the base type still gets the right fields and an xsi:type attribute.
        /// </summary>
        private void Write3_SysSubEntry(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry o, bool isNullable, bool needType)
        {
            if ((object)(o) == null)
            {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // The dispatch runs only when needType is false. Each branch compares the exact
            // runtime type, so a class deriving from one of the listed types matches none of them
            // and reaches the final throw.
            if (!needType)
            {
                System.Type t = o.GetType();
                // Because each test is an exact equality, the order of the branches does not
                // affect which writer is chosen.
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry))
                {
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue))
                {
                    // Each branch passes n, ns and isNullable unchanged but sets needType to true,
                    // so the target writes the concrete type's xsi:type and skips its own check.
                    // For example, a SysIndexColumn passed here ends up as element n with xsi:type
                    // SysIndexColumn.
                    Write16_SysColumnEncryptionKeyValue(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue)o), isNullable, true);
                    // The return after each call stops the chain, since the target has already
                    // written and closed the whole element.
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate))
                {
                    Write143_SysSecurityPredicate(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry))
                {
                    Write123_SysFullTextPropertyListEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage))
                {
                    Write104_SysServiceContractMessageUsage(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage))
                {
                    Write102_SysServiceContractUsage(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType))
                {
                    Write98_SysEventNotificationEventType(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord))
                {
                    Write88_SysFullTextStopWord(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination))
                {
                    Write84_SysPartitionSchemeDestination(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue))
                {
                    // Some targets have names such as Write81_Item or Write41_Item rather than the
                    // type name; each is still paired with the type tested just above it.
                    Write81_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference))
                {
                    Write70_SysAssemblyReference(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn))
                {
                    Write67_SysIndexColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn))
                {
                    Write64_SysStatisticsColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent))
                {
                    Write55_SysDDLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent))
                {
                    Write52_SysDMLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent))
                {
                    Write49_SysAssemblyDDLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent))
                {
                    Write46_SysAssemblyDMLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn))
                {
                    Write41_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn))
                {
                    Write31_SysForeignKeyConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn))
                {
                    Write27_SysUniqueConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn))
                {
                    Write23_SysPrimaryKeyConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn))
                {
                    Write4_SysFullTextIndexColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)o), isNullable, true);
                    return;
                }
                else {
                    // Any runtime type not listed, including a new SysSubEntry subclass, ends
                    // here, so adding a sub-entry type needs a new branch and a matching writer.
                    throw CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// XmlSerializationWriter declares InitCallbacks abstract, so this override must exist; its
        /// empty body registers no callbacks for this writer.
        /// </summary>
        protected override void InitCallbacks() {
        }
    }
}
