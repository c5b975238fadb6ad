/*
 * Turns constraint, trigger and assembly-routine schema objects into XML elements through the
 * XmlSerializationWriter base class, with one private Write method per type. Each object writer
 * first handles null: it writes a nil tag only when the object is nullable. Unless an xsi:type is
 * to be written, it then requires the runtime type to be exactly its own. It opens the element,
 * writes child elements in a fixed order and closes it. Nested lists go through per-item writers,
 * and enum fields go through string mappers for referential actions and DML trigger events. The
 * writers for SysConstraint, SysTableChildDefinableObject and SysTableChildObject only dispatch on
 * the exact runtime type, passing needType true so the concrete element carries an xsi:type
 * attribute.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Writes a SysUniqueConstraint as element n in namespace ns. The order is the
        /// ReferencedFullTextIndexes list, the name and numeric identity fields, the two flags, and
        /// finally the column list. The dispatchers in this class call it with needType true, so
        /// the element then records its concrete type.
        /// </summary>
        private void Write28_SysUniqueConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint o, bool isNullable, bool needType) {
            // A null object produces an empty element marked xsi:nil only when isNullable is true;
            // otherwise nothing at all is written and the parent simply has no such child.
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // When no xsi:type will be written, the element can only describe the declared type,
            // so any subclass instance is rejected here with an exception instead of being written
            // under the wrong type.
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            // The object is passed in so the closing WriteEndElement(o) at the end matches this
            // start; keep the two paired if an early return is ever added between them.
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type attribute has to come right after the start tag and before any child
            // element, because XML attributes cannot follow content.
            if (needType) WriteXsiType("SysUniqueConstraint", "");
            // The explicit cast needs the property's value to be a List<SysEntry> or null; any
            // other collection object here throws InvalidCastException before anything else inside
            // the element is written.
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // A null list omits the ReferencedFullTextIndexes wrapper entirely, while an empty
            // list still writes an empty wrapper, so the two cases give different XML.
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    // Items are written with isNullable true, so a null entry still yields an
                    // element marked nil instead of vanishing; needType false asks for no xsi:type
                    // on each item.
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            // WriteElementString skips the element when the string is null, so a missing name
            // leaves no Name element at all rather than an empty one; non-null text is escaped.
            WriteElementString("Name", "", o.Name);
            // XmlConvert gives culture-independent text, so an ObjectID of 1234 is written as 1234
            // with no group separator whatever the thread culture; the raw variant writes it
            // unescaped, which suits text that holds only digits, signs or letters.
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(o.ParentObjectID));
            WriteElementStringRaw("UniqueIndexID", "", System.Xml.XmlConvert.ToString(o.UniqueIndexID));
            // For a bool value XmlConvert writes the lowercase XML Schema forms, so true becomes
            // true and false becomes false, never True or 1.
            WriteElementStringRaw("IsSystemNamed", "", System.Xml.XmlConvert.ToString(o.IsSystemNamed));
            WriteElementStringRaw("IsTableConstraint", "", System.Xml.XmlConvert.ToString(o.IsTableConstraint));
            // The column list follows the same null-versus-empty rule as the full-text index list
            // and is always the last child of the constraint element.
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> a_8 = o.UniqueConstraintColumns;
            if ((a_8 != null)) {
                WriteStartElement("UniqueConstraintColumns", "", null, false);
                for (int ia = 0; (ia < a_8.Count); ia = (ia + 1)) {
                    // Each column is written by Write27 under the fixed element name
                    // SysUniqueConstraintColumn, nullable and without xsi:type.
                    Write27_SysUniqueConstraintColumn("SysUniqueConstraintColumn", "", a_8[ia], true, false);
                }
                WriteEndElement();
            }
            // Closes the element opened for o; the list wrappers above were closed with the
            // parameterless WriteEndElement because they were opened without an object.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one unique-constraint column as a flat element of six scalar children with no
        /// nested lists, after the same null and exact-type checks as the constraint writer.
        /// </summary>
        private void Write27_SysUniqueConstraintColumn(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysUniqueConstraintColumn", "");
            // The call order here fixes the child order in the output, from IndexColumnID through
            // PartitionOrdinal; reordering these calls changes the document's element sequence.
            WriteElementStringRaw("IndexColumnID", "", System.Xml.XmlConvert.ToString(o.IndexColumnID));
            WriteElementStringRaw("ColumnID", "", System.Xml.XmlConvert.ToString(o.ColumnID));
            WriteElementStringRaw("KeyOrdinal", "", System.Xml.XmlConvert.ToString(o.KeyOrdinal));
            WriteElementStringRaw("IsDescendingKey", "", System.Xml.XmlConvert.ToString(o.IsDescendingKey));
            WriteElementStringRaw("IsIncludedColumn", "", System.Xml.XmlConvert.ToString(o.IsIncludedColumn));
            WriteElementStringRaw("PartitionOrdinal", "", System.Xml.XmlConvert.ToString(o.PartitionOrdinal));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysForeignKeyConstraint. The order is the full-text index list, the identity
        /// fields, the key index and state flags, the delete and update actions as text, the
        /// system-named flag, the parent and referenced object IDs, and last the column mappings.
        /// </summary>
        private void Write32_SysForeignKeyConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysForeignKeyConstraint", "");
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", o.Name);
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw("KeyIndexID", "", System.Xml.XmlConvert.ToString(o.KeyIndexID));
            WriteElementStringRaw("IsDisabled", "", System.Xml.XmlConvert.ToString(o.IsDisabled));
            WriteElementStringRaw("IsNotForReplication", "", System.Xml.XmlConvert.ToString(o.IsNotForReplication));
            // Both referential actions pass through Write30, which returns the enum member's name;
            // an undefined value throws there, leaving this element partly written in the output.
            WriteElementString("DeleteReferentialAction", "", Write30_ForeignKeyReferentialAction(o.DeleteReferentialAction));
            WriteElementString("UpdateReferentialAction", "", Write30_ForeignKeyReferentialAction(o.UpdateReferentialAction));
            WriteElementStringRaw("IsSystemNamed", "", System.Xml.XmlConvert.ToString(o.IsSystemNamed));
            WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(o.ParentObjectID));
            WriteElementStringRaw("ReferencedObjectID", "", System.Xml.XmlConvert.ToString(o.ReferencedObjectID));
            WriteElementStringRaw("IsTableConstraint", "", System.Xml.XmlConvert.ToString(o.IsTableConstraint));
            // The column mappings come last; a null list omits ForeignKeyConstraintColumns, while
            // an empty list writes that wrapper with no children.
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> a_12 = o.ForeignKeyConstraintColumns;
            if ((a_12 != null)) {
                WriteStartElement("ForeignKeyConstraintColumns", "", null, false);
                for (int ia = 0; (ia < a_12.Count); ia = (ia + 1)) {
                    // Each mapping is handed to Write31 as a nullable item without xsi:type, so a
                    // subclass of SysForeignKeyConstraintColumn in the list throws there.
                    Write31_SysForeignKeyConstraintColumn("SysForeignKeyConstraintColumn", "", a_12[ia], true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one foreign-key column mapping as three ID children, ConstraintColumnID,
        /// ParentColumnID and ReferencedColumnID, in that order, after the usual null and
        /// exact-type checks.
        /// </summary>
        private void Write31_SysForeignKeyConstraintColumn(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysForeignKeyConstraintColumn", "");
            WriteElementStringRaw("ConstraintColumnID", "", System.Xml.XmlConvert.ToString(o.ConstraintColumnID));
            WriteElementStringRaw("ParentColumnID", "", System.Xml.XmlConvert.ToString(o.ParentColumnID));
            WriteElementStringRaw("ReferencedColumnID", "", System.Xml.XmlConvert.ToString(o.ReferencedColumnID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps each of the four defined referential actions to its member name, so
        /// ForeignKeyReferentialAction.SetNull yields "SetNull". Any other value, such as a number
        /// cast to the enum, reaches the default branch. That branch throws with the value
        /// converted to long and formatted in the invariant culture, so
        /// (ForeignKeyReferentialAction)9 is reported as "9".
        /// </summary>
        private string Write30_ForeignKeyReferentialAction(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.NoAction: s = @"NoAction"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.Cascade: s = @"Cascade"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.SetNull: s = @"SetNull"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction.SetDefault: s = @"SetDefault"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.ForeignKeyReferentialAction");
            }
            return s;
        }
        
        /// <summary>
        /// Dispatches a SysConstraint to the writer for its exact runtime type. The comparison uses
        /// Type equality, not is-checks, so only the listed types are routed and any other subclass
        /// reaches the final else and throws. Each call passes needType true so the concrete writer
        /// adds an xsi:type attribute.
        /// </summary>
        private void Write22_SysConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Routing happens only when needType is false; with needType true none of these
            // branches run.
            if (!needType) {
                System.Type t = o.GetType();
                if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysConstraint))) {
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint))) {
                    // Returning right after the delegated call ends this method once the concrete
                    // writer has produced the whole element.
                    Write32_SysForeignKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint))) {
                    Write28_SysUniqueConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint))) {
                    // Because every test is an exact Type comparison, the order of these branches
                    // never changes which writer runs for a given object.
                    Write25_SysDefinableConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint))) {
                    Write29_SysDefaultConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint))) {
                    Write26_SysCheckConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint))) {
                    Write24_SysPrimaryKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else {
                    // A runtime type outside the listed ones is reported through
                    // CreateUnknownTypeException, so the serialization call fails instead of
                    // writing a partial element.
                    throw CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// Writes a SysAssemblyDmlTrigger. The order is the full-text index list, the identity
        /// fields, the parent ID and state flags, the assembly ID, class and method,
        /// NullOnNullInput and ExecuteAsPrincipalID, and finally its events.
        /// </summary>
        private void Write47_SysAssemblyDMLTrigger(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text SysAssemblyDMLTrigger differs in case from the CLR class name
            // SysAssemblyDmlTrigger, so the attribute value cannot be derived from the type name.
            if (needType) WriteXsiType("SysAssemblyDMLTrigger", "");
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", o.Name);
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(o.ParentObjectID));
            WriteElementStringRaw("IsDisabled", "", System.Xml.XmlConvert.ToString(o.IsDisabled));
            WriteElementStringRaw("IsNotForReplication", "", System.Xml.XmlConvert.ToString(o.IsNotForReplication));
            WriteElementStringRaw("IsInsteadOfTrigger", "", System.Xml.XmlConvert.ToString(o.IsInsteadOfTrigger));
            WriteElementStringRaw("AssemblyID", "", System.Xml.XmlConvert.ToString(o.AssemblyID));
            // AssemblyClass and AssemblyMethod are strings written through WriteElementString, so
            // like Name they are escaped and left out entirely when null.
            WriteElementString("AssemblyClass", "", o.AssemblyClass);
            WriteElementString("AssemblyMethod", "", o.AssemblyMethod);
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalID));
            // Each event goes to Write46 under the element name SysAssemblyDMLTriggerEvent; a null
            // list omits the AssemblyDMLTriggerEvents wrapper, and an empty list writes it empty.
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> a_14 = o.AssemblyDMLTriggerEvents;
            if ((a_14 != null)) {
                WriteStartElement("AssemblyDMLTriggerEvents", "", null, false);
                for (int ia = 0; (ia < a_14.Count); ia = (ia + 1)) {
                    Write46_SysAssemblyDMLTriggerEvent("SysAssemblyDMLTriggerEvent", "", a_14[ia], true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one assembly trigger event as three children: the event kind as text from
        /// Write45, then IsFirst and IsLast.
        /// </summary>
        private void Write46_SysAssemblyDMLTriggerEvent(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysAssemblyDMLTriggerEvent", "");
            // An EventType outside Insert, Update and Delete makes Write45 throw after this
            // element's start tag has already been written.
            WriteElementString("EventType", "", Write45_DMLTriggerEvent(o.EventType));
            WriteElementStringRaw("IsFirst", "", System.Xml.XmlConvert.ToString(o.IsFirst));
            WriteElementStringRaw("IsLast", "", System.Xml.XmlConvert.ToString(o.IsLast));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps the three DML trigger events to their member names and is shared by both trigger
        /// event writers, so changing a string here changes both outputs. DmlTriggerEvent.Update
        /// yields "Update", while an undefined value such as (DmlTriggerEvent)8 throws with "8" in
        /// the message.
        /// </summary>
        private string Write45_DMLTriggerEvent(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Insert: s = @"Insert"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Update: s = @"Update"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent.Delete: s = @"Delete"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.DMLTriggerEvent");
            }
            return s;
        }
        
        /// <summary>
        /// Writes a SysDmlTrigger. Unlike the assembly trigger it carries Definition text and the
        /// ANSI-nulls, quoted-identifier, schema-bound, full-text reference and IsRecompiled flags,
        /// and it has no assembly fields. Its events come last through Write52.
        /// </summary>
        private void Write53_SysDMLTrigger(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text SysDMLTrigger differs in case from the CLR class SysDmlTrigger, so
            // renaming either one does not change the other.
            if (needType) WriteXsiType("SysDMLTrigger", "");
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", o.Name);
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            // Definition goes through WriteElementString, so characters such as < and & in it are
            // escaped rather than written raw; a null definition omits the element.
            WriteElementString("Definition", "", o.Definition);
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(o.UsesAnsiNulls));
            WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(o.UsesQuotedIdentifier));
            WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(o.IsSchemaBound));
            WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(o.ContainsFullTextIndexReference));
            WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(o.ParentObjectID));
            WriteElementStringRaw("IsDisabled", "", System.Xml.XmlConvert.ToString(o.IsDisabled));
            WriteElementStringRaw("IsNotForReplication", "", System.Xml.XmlConvert.ToString(o.IsNotForReplication));
            WriteElementStringRaw("IsInsteadOfTrigger", "", System.Xml.XmlConvert.ToString(o.IsInsteadOfTrigger));
            WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(o.IsRecompiled));
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalID));
            // Events follow the same null-versus-empty wrapper rule as the other lists and are
            // written item by item through Write52.
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent> a_18 = o.DMLTriggerEvents;
            if ((a_18 != null)) {
                WriteStartElement("DMLTriggerEvents", "", null, false);
                for (int ia = 0; (ia < a_18.Count); ia = (ia + 1)) {
                    Write52_SysDMLTriggerEvent("SysDMLTriggerEvent", "", a_18[ia], true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Same three children as Write46 (EventType, IsFirst, IsLast), but for the event type of
        /// the non-assembly trigger; both rely on Write45 for the enum text.
        /// </summary>
        private void Write52_SysDMLTriggerEvent(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysDMLTriggerEvent", "");
            WriteElementString("EventType", "", Write45_DMLTriggerEvent(o.EventType));
            WriteElementStringRaw("IsFirst", "", System.Xml.XmlConvert.ToString(o.IsFirst));
            WriteElementStringRaw("IsLast", "", System.Xml.XmlConvert.ToString(o.IsLast));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Dispatches a SysTableChildDefinableObject. Only an exact SysDmlTrigger is routed onward,
        /// with needType true so its element carries the SysDMLTrigger xsi:type. Any other runtime
        /// type except the base type itself throws.
        /// </summary>
        private void Write51_SysTableChildDefinableObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject))) {
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger))) {
                    Write53_SysDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// Routes a SysTableChildObject by exact runtime type to one of ten writers, covering both
        /// triggers, the intermediate SysTableChildDefinableObject and SysConstraint types, and
        /// every concrete constraint. A runtime type not listed here throws, even if an
        /// intermediate dispatcher such as Write22 has a branch for it.
        /// </summary>
        private void Write21_SysTableChildObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject))) {
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject))) {
                    // An object whose exact type is SysTableChildDefinableObject goes to Write51,
                    // while a SysDmlTrigger is matched directly below and never passes through
                    // Write51.
                    Write51_SysTableChildDefinableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger))) {
                    Write53_SysDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger))) {
                    Write47_SysAssemblyDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysConstraint))) {
                    // An exact SysConstraint goes to Write22, whereas the concrete constraint
                    // types are matched here directly and never pass through Write22.
                    Write22_SysConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint))) {
                    Write32_SysForeignKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint))) {
                    Write28_SysUniqueConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint))) {
                    Write25_SysDefinableConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint))) {
                    Write29_SysDefaultConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint))) {
                    Write26_SysCheckConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)(o)), isNullable, true);
                    return;
                }
                else                 if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint))) {
                    Write24_SysPrimaryKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else {
                    throw CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// Writes a SysAssemblyStoredProcedure: the full-text index list, the identity fields, the
        /// assembly ID, class and method, NullOnNullInput and ExecuteAsPrincipalID. Unlike the
        /// trigger writers it has no parent ID, state flags or nested child list.
        /// </summary>
        private void Write35_SysAssemblyStoredProcedure(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysAssemblyStoredProcedure", "");
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", o.Name);
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            // The assembly ID, class and method are written in the same relative order as in the
            // assembly trigger and scalar function writers, followed by the same two execution
            // settings.
            WriteElementStringRaw("AssemblyID", "", System.Xml.XmlConvert.ToString(o.AssemblyId));
            WriteElementString("AssemblyClass", "", o.AssemblyClass);
            WriteElementString("AssemblyMethod", "", o.AssemblyMethod);
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalId));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysAssemblyScalarFunction with the same child elements in the same order as
        /// Write35; only the accepted CLR type and the xsi:type text differ.
        /// </summary>
        private void Write40_SysAssemblyScalarFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)) {
                    throw CreateUnknownTypeException(o);
                }
            }
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysAssemblyScalarFunction", "");
            System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; (ia < a_0.Count); ia = (ia + 1)) {
                    Write133_SysEntry("SysEntry", "", a_0[ia], true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", o.Name);
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw("AssemblyID", "", System.Xml.XmlConvert.ToString(o.AssemblyId));
            WriteElementString("AssemblyClass", "", o.AssemblyClass);
            WriteElementString("AssemblyMethod", "", o.AssemblyMethod);
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalId));
            WriteEndElement(o);
        }
    }
}
