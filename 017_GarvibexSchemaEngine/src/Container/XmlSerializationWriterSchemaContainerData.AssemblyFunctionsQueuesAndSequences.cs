/*
 * Writes schema element objects as XML through the XmlSerializationWriter base, with one private
 * method for each element type. Each method takes the element name n, the namespace ns, the object
 * and two flags. A writer first handles a null object, then checks the object's type, writes the
 * start tag and an optional xsi:type attribute, then the child elements in a fixed order, then the
 * end tag. Lists become a wrapper element whose items go through their own writer, such as the
 * SysEntry writer or Write41 for order columns. Write34 looks at the runtime type of a
 * programmable object and forwards it to the writer for that concrete type with needType set.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;


    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// Writes a table function as element n, in this order: the ReferencedFullTextIndexes list,
        /// the identity and assembly fields, then the AssemblyTableFunctionOrderColumns list. The
        /// order of these calls fixes the order of the child elements in the output.
        /// </summary>
        private void Write42_SysAssemblyTableFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction o, bool isNullable, bool needType) {
            // A null object produces an element marked xsi:nil only when isNullable is true.
            // Otherwise it leaves nothing in the output, so the member is simply absent.
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Without needType, only the exact declared type is accepted. A subclass instance
            // raises the base class unknown type exception, because no xsi:type attribute would be
            // written to name it.
            if (!needType && (o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction))) throw CreateUnknownTypeException(o);
            // Passing o lets the base writer mark the object as in use until WriteEndElement(o) at
            // the end, which is how reference cycles are caught. These start and end calls must
            // stay paired.
            WriteStartElement(n, ns, o, false, null);
            // When the caller asks for the type to be named, as Write34 does when it forwards
            // here, the start tag gets an xsi:type attribute with the local type name and an empty
            // namespace.
            if (needType) WriteXsiType(@"SysAssemblyTableFunction", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // A null list leaves out the wrapper element entirely, while an empty list still
            // yields an empty ReferencedFullTextIndexes element. The two cases therefore stay
            // distinct in the XML.
            if ((object)(a_0) != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia_0 = 0; ia_0 < ((global::System.Collections.ICollection)a_0).Count; ia_0++) {
                    // Items are written with isNullable true, so a null entry in the list becomes
                    // a nil SysEntry element and keeps its place.
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[((int)ia_0)]), true, false);
                }
                WriteEndElement();
            }
            // Strings go through WriteElementString, which escapes text and writes nothing for a
            // null value. Numbers and booleans are converted by XmlConvert into invariant XML text
            // and written raw, so a true NullOnNullInput appears as the literal true.
            WriteElementString(@"Name", @"", ((string)o.Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString(o.AssemblyId));
            WriteElementString(@"AssemblyClass", @"", ((string)o.AssemblyClass));
            WriteElementString(@"AssemblyMethod", @"", ((string)o.AssemblyMethod));
            WriteElementStringRaw(@"NullOnNullInput", @"", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            WriteElementStringRaw(@"ExecuteAsPrincipalID", @"", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalId));
            // The order column list follows the same null-versus-empty rule as the full text index
            // list, and each column is handed to Write41 with isNullable true.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn> a_12 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>)(o.AssemblyTableFunctionOrderColumns));
            if ((object)(a_12) != null) {
                WriteStartElement(@"AssemblyTableFunctionOrderColumns", @"", null, false);
                for (int ia_12 = 0; ia_12 < ((global::System.Collections.ICollection)a_12).Count; ia_12++) {
                    Write41_Item(@"SysAssemblyTableFunctionOrderColumn", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn)a_12[((int)ia_12)]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes one order column of a table function as three raw values, OrderColumnID, ColumnID
        /// and IsDescending; a descending column shows as true.
        /// </summary>
        private void Write41_Item(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAssemblyTableFunctionOrderColumn", @"");
            WriteElementStringRaw(@"OrderColumnID", @"", System.Xml.XmlConvert.ToString(o.OrderColumnID));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString(o.ColumnID));
            WriteElementStringRaw(@"IsDescending", @"", System.Xml.XmlConvert.ToString(o.IsDescending));
            WriteEndElement(o);
        }

        /// <summary>
        /// Picks the writer for an assembly programmable object by its exact runtime type rather
        /// than by its declared type.
        /// </summary>
        private void Write34_SysAssemblyProgrammableObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                // The comparison is by exact type, so a further subclass of one of the listed
                // types matches no branch and ends in the unknown type exception.
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)) {
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)) {
                    // Each recognised subclass is forwarded with needType true. For example, a
                    // SysAssemblyTableFunction held in a SysAssemblyProgrammableObject member
                    // keeps the element name n but is tagged with xsi:type
                    // SysAssemblyTableFunction.
                    Write42_SysAssemblyTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)) {
                    Write40_SysAssemblyScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)) {
                    Write35_SysAssemblyStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)o), isNullable, true);
                    return;
                }
                else
                    throw CreateUnknownTypeException(o);
            }
        }

        /// <summary>
        /// Writes an aggregate function with the same members, in the same order, as the table
        /// function writer up to ExecuteAsPrincipalID, but with no order column list after it.
        /// </summary>
        private void Write38_SysAggregateFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAggregateFunction", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((object)(a_0) != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia_0 = 0; ia_0 < ((global::System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[((int)ia_0)]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((string)o.Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString(o.AssemblyId));
            WriteElementString(@"AssemblyClass", @"", ((string)o.AssemblyClass));
            WriteElementString(@"AssemblyMethod", @"", ((string)o.AssemblyMethod));
            WriteElementStringRaw(@"NullOnNullInput", @"", System.Xml.XmlConvert.ToString(o.NullOnNullInput));
            // The member read here is ExecuteAsPrincipalID, while the table function writer reads
            // ExecuteAsPrincipalId. Both are written under the same element name.
            WriteElementStringRaw(@"ExecuteAsPrincipalID", @"", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalID));
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a service queue: the common identity fields, then MaxReaders, the activation
        /// procedure name, its execute-as principal, four enable flags and DataSpaceID.
        /// </summary>
        private void Write63_SysServiceQueue(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysServiceQueue", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((object)(a_0) != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia_0 = 0; ia_0 < ((global::System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[((int)ia_0)]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((string)o.Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw(@"MaxReaders", @"", System.Xml.XmlConvert.ToString(o.MaxReaders));
            // A null ActivationProcedure produces no element at all. The value members around it
            // always produce one, because XmlConvert turns them into non-null text first.
            WriteElementString(@"ActivationProcedure", @"", ((string)o.ActivationProcedure));
            WriteElementStringRaw(@"ExecuteAsPrincipalID", @"", System.Xml.XmlConvert.ToString(o.ExecuteAsPrincipalID));
            WriteElementStringRaw(@"IsActivationEnabled", @"", System.Xml.XmlConvert.ToString(o.IsActivationEnabled));
            WriteElementStringRaw(@"IsReceiveEnabled", @"", System.Xml.XmlConvert.ToString(o.IsReceiveEnabled));
            WriteElementStringRaw(@"IsEnqueueEnabled", @"", System.Xml.XmlConvert.ToString(o.IsEnqueueEnabled));
            WriteElementStringRaw(@"IsRetentionEnabled", @"", System.Xml.XmlConvert.ToString(o.IsRetentionEnabled));
            WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString(o.DataSpaceID));
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a sequence: the identity fields and ParentObjectID, then four range values, then
        /// the cycling and caching settings and UserTypeID.
        /// </summary>
        private void Write122_SysSequence(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence))) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSequence", @"");
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((object)(a_0) != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia_0 = 0; ia_0 < ((global::System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[((int)ia_0)]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((string)o.Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString(o.ObjectId));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString(o.PrincipalId));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString(o.SchemaId));
            WriteElementStringRaw(@"ParentObjectID", @"", System.Xml.XmlConvert.ToString(o.ParentObjectID));
            // StartValue, Increment, MinimumValue and MaximumValue are passed as plain object to
            // Write1_Object, with isNullable and needType both false. How each value is rendered
            // is therefore decided there, not by an XmlConvert call as for the other members.
            Write1_Object(@"StartValue", @"", ((object)o.StartValue), false, false);
            Write1_Object(@"Increment", @"", ((object)o.Increment), false, false);
            Write1_Object(@"MinimumValue", @"", ((object)o.MinimumValue), false, false);
            Write1_Object(@"MaximumValue", @"", ((object)o.MaximumValue), false, false);
            WriteElementStringRaw(@"IsCycling", @"", System.Xml.XmlConvert.ToString(o.IsCycling));
            WriteElementStringRaw(@"IsCached", @"", System.Xml.XmlConvert.ToString(o.IsCached));
            // CacheSize is written whatever IsCached holds. The two are separate elements, and
            // nothing here ties one to the other.
            WriteElementStringRaw(@"CacheSize", @"", System.Xml.XmlConvert.ToString(o.CacheSize));
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString(o.UserTypeID));
            // Closing with o ends the in-use tracking that WriteStartElement began for this
            // sequence.
            WriteEndElement(o);
        }
    }
}
