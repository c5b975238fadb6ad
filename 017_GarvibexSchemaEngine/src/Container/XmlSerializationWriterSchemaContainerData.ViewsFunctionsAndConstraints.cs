/*
 * Serializes views, scalar and table functions, stored procedures, primary-key, check and default
 * constraints into XML elements using the framework XmlSerializationWriter base class, with the
 * missing-XML-comment warning turned off for the public partial class. Each concrete writer
 * follows one sequence: write a nil element or nothing for null, reject a run-time type that
 * differs from its declared type unless xsi:type was requested, open the element, emit the
 * optional ReferencedFullTextIndexes wrapper, write the scalar fields in a fixed order, and close.
 * Write18_SysDefinableObject and Write25_SysDefinableConstraint choose a concrete writer by exact
 * run-time type and call it with needType set, which makes that writer add xsi:type. Nested
 * entries and key columns are handed to Write133_SysEntry and
 * Write23_SysPrimaryKeyConstraintColumn, so one call writes a whole subtree on the base class's
 * output.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Xml.Serialization;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Writes a SysView as the element named n in namespace ns. isNullable controls what a null
        /// view becomes, and needType says whether the element must carry an xsi:type attribute;
        /// the dispatcher Write18_SysDefinableObject passes true so a view held in a base-typed
        /// slot is marked as a SysView.
        /// </summary>
        private void Write37_SysView(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView o, bool isNullable, bool needType) {
            // A null view produces a nil-marked element only when isNullable is true; otherwise
            // nothing is written, so the element is simply absent from the output rather than
            // empty.
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Without a requested xsi:type, the run-time type must be exactly SysView. A subclass
            // instance would otherwise be written with only the SysView fields and no marker of
            // its real type, so it is rejected with the base class's unknown-type exception before
            // any output is produced.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView))) throw this.CreateUnknownTypeException(o);
            }
            // The object itself is passed so the base class can associate it with the open
            // element; the matching WriteEndElement(o) at the end takes the same object, so every
            // early exit has to happen before this point.
            this.WriteStartElement(n, ns, o, false, null);
            // The type name goes out with an empty namespace, matching the empty namespace used
            // for every child element below.
            if (needType) this.WriteXsiType("SysView", "");
            // The list is read once into a local. Null omits the whole ReferencedFullTextIndexes
            // wrapper, while an empty list still writes an empty wrapper element, so null and
            // empty remain distinguishable in the XML.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                // Each entry becomes a SysEntry child written with isNullable true and needType
                // false, the same arguments every list loop in this file uses; a list of three
                // entries yields three SysEntry children in list order.
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // Text fields use WriteElementString, which escapes markup characters such as angle
            // brackets and ampersands that Name or Definition text may contain.
            this.WriteElementString("Name", "", ((string)(o.Name)));
            // Numeric and boolean fields use the raw writer because XmlConvert output needs no
            // escaping and does not depend on the current culture: an ObjectId of 1234 is written
            // as 1234 and a true flag as true.
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            // These view-only flags follow the fields shared with the function writers; the order
            // of calls here is exactly the order of child elements in the output, so inserting or
            // moving a field changes the XML layout.
            this.WriteElementStringRaw("HasOpaqueMetadata", "", System.Xml.XmlConvert.ToString(((bool)(o.HasOpaqueMetadata))));
            this.WriteElementStringRaw("WithCheckOption", "", System.Xml.XmlConvert.ToString(((bool)(o.WithCheckOption))));
            this.WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.IsRecompiled))));
            this.WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.NullOnNullInput))));
            this.WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.ExecuteAsPrincipalID))));
            this.WriteElementStringRaw("IsUserView", "", System.Xml.XmlConvert.ToString(((bool)(o.IsUserView))));
            this.WriteElementStringRaw("HasInsteadOfTrigger", "", System.Xml.XmlConvert.ToString(((bool)(o.HasInsteadOfTrigger))));
            // Closes the element opened above and pairs with the WriteStartElement call that
            // received the same object.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysScalarFunction as element n in namespace ns, with the same null handling,
        /// exact-type check and xsi:type rule as the view writer.
        /// </summary>
        private void Write39_SysScalarFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Only an exact SysScalarFunction is accepted here unless the caller asked for
            // xsi:type; derived instances raise the unknown-type exception.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysScalarFunction", "");
            // A null list leaves out the wrapper; an empty list yields an empty
            // ReferencedFullTextIndexes element.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // The shared header of Name, ObjectID, PrincipalID, SchemaID and Definition comes
            // first, in the same order as in the view and procedure writers.
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            // Unlike the view writer, there is no HasOpaqueMetadata or WithCheckOption here; the
            // function-specific block runs from IsRecompiled to IsUserFunction.
            this.WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.IsRecompiled))));
            this.WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.NullOnNullInput))));
            this.WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.ExecuteAsPrincipalID))));
            this.WriteElementStringRaw("IsUserFunction", "", System.Xml.XmlConvert.ToString(((bool)(o.IsUserFunction))));
            // Ends the element opened with this same object.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysInlineTableFunction; its child elements are the same set and order as the
        /// scalar and multi-statement table function writers, so only the element name and the
        /// xsi:type value differ between them.
        /// </summary>
        private void Write43_SysInlineTableFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact-type check; reached with needType false only for a value whose declared type
            // is already SysInlineTableFunction.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysInlineTableFunction", "");
            // Full-text index references are written before any scalar field, so they appear as
            // the first child when the list is not null.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // Name and Definition are escaped; every other scalar below is written raw through
            // XmlConvert.
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            this.WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.IsRecompiled))));
            this.WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.NullOnNullInput))));
            this.WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.ExecuteAsPrincipalID))));
            // IsUserFunction closes the field list; booleans come out as the lowercase literals
            // true or false.
            this.WriteElementStringRaw("IsUserFunction", "", System.Xml.XmlConvert.ToString(((bool)(o.IsUserFunction))));
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysTableFunction with the same layout as the inline table function writer; a
        /// dispatcher call passes needType true, producing xsi:type="SysTableFunction" on element
        /// n.
        /// </summary>
        private void Write44_SysTableFunction(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact-type check for the direct, non-polymorphic call path.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysTableFunction", "");
            // Null list means no wrapper; each non-null list produces one SysEntry child per item.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // Shared header fields, written in the same fixed order used across all definable
            // objects in this file.
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            this.WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.IsRecompiled))));
            this.WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.NullOnNullInput))));
            this.WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.ExecuteAsPrincipalID))));
            this.WriteElementStringRaw("IsUserFunction", "", System.Xml.XmlConvert.ToString(((bool)(o.IsUserFunction))));
            // Closes the element for this object.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysSystemStoredProcedure; it has the shortest definable layout here, ending at
        /// ContainsFullTextIndexReference with no recompile, null-input, execute-as or user flags.
        /// </summary>
        private void Write129_SysSystemStoredProcedure(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact SysSystemStoredProcedure only, unless xsi:type was requested.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysSystemStoredProcedure", "");
            // Optional wrapper of SysEntry children for referenced full-text indexes.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            // Last field for this type; the element is closed right after it.
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysUserSystemStoredProcedure with the same child elements and order as the
        /// system stored procedure writer; only the element's xsi:type value tells the two apart
        /// when written through the dispatcher.
        /// </summary>
        private void Write130_SysUserSystemStoredProcedure(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact-type check; a derived instance is rejected rather than written with a partial
            // field set.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysUserSystemStoredProcedure", "");
            // Null list omits the wrapper; empty list writes it with no children.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // Header fields followed by the four module flags, mirroring the system stored
            // procedure layout.
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesAnsiNulls))));
            this.WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.UsesQuotedIdentifier))));
            this.WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSchemaBound))));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            // Closes the element opened for this object.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Dispatches a value declared as SysDefinableObject to the writer for its concrete class.
        /// For example, a SysView passed here with needType false matches the SysView branch and is
        /// written by Write37_SysView with needType true, giving element n with xsi:type="SysView"
        /// and the view's fields.
        /// </summary>
        private void Write18_SysDefinableObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Dispatch happens only on the needType false path; the run-time type is read once and
            // compared by exact equality against each known class.
            if ((needType == false)) {
                global::System.Type t0 = o.GetType();
                // Because every test is exact type equality, the order of these branches does not
                // change which writer runs.
                if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject))) {
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure))) {
                    // Passing needType true makes the concrete writer skip its own exact-type
                    // check and emit xsi:type naming the concrete class, so the element records
                    // which subclass it held; n, ns and isNullable pass through unchanged.
                    this.Write130_SysUserSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)(o)), isNullable, true);
                    // Returning immediately ensures only one writer handles the object.
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure))) {
                    this.Write129_SysSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction))) {
                    this.Write44_SysTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction))) {
                    this.Write43_SysInlineTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction))) {
                    this.Write39_SysScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView))) {
                    this.Write37_SysView(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure))) {
                    // Replication filter procedures, stored procedures, rules and defaults are
                    // written by their own writers using the same call pattern.
                    this.Write36_SysReplicationFilterProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure))) {
                    this.Write33_SysStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule))) {
                    this.Write20_SysRule(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault))) {
                    this.Write19_SysDefault(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)(o)), isNullable, true);
                    return;
                }
                else {
                    // Any run-time type not listed, including a subclass of a listed class since
                    // the comparison is exact, raises the base class's unknown-type exception.
                    throw this.CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// Writes a SysPrimaryKeyConstraint. It carries no Definition; after the header it writes
        /// parent object, unique index and naming flags, then the key column list as the final
        /// child.
        /// </summary>
        private void Write24_SysPrimaryKeyConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact SysPrimaryKeyConstraint only on the direct call path.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysPrimaryKeyConstraint", "");
            // Referenced full-text index entries come first, wrapped only when the list is not
            // null.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            // ParentObjectID and UniqueIndexID are integers written raw, e.g. a parent object of
            // 77 becomes 77.
            this.WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ParentObjectID))));
            this.WriteElementStringRaw("UniqueIndexID", "", System.Xml.XmlConvert.ToString(((int)(o.UniqueIndexID))));
            this.WriteElementStringRaw("IsSystemNamed", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSystemNamed))));
            this.WriteElementStringRaw("IsTableConstraint", "", System.Xml.XmlConvert.ToString(((bool)(o.IsTableConstraint))));
            // The key column list is written after all scalar fields; null omits the
            // PrimaryKeyConstraintColumns wrapper and an empty list gives an empty wrapper.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> a_7 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>)(o.PrimaryKeyConstraintColumns));
            if ((a_7 != null)) {
                this.WriteStartElement("PrimaryKeyConstraintColumns", "", null, false);
                // Columns are written in list order, so a list holding key columns with KeyOrdinal
                // 1 then 2 produces two SysPrimaryKeyConstraintColumn children in that same order;
                // the writer does not sort by ordinal.
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_7)).Count; ia++) {
                    this.Write23_SysPrimaryKeyConstraintColumn("SysPrimaryKeyConstraintColumn", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn)(a_7[ia])), true, false);
                }
                this.WriteEndElement();
            }
            // Closes the constraint element after its column list.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one primary key column with six raw fields and no nested lists; it is called for
        /// each item of a constraint's column list with isNullable true.
        /// </summary>
        private void Write23_SysPrimaryKeyConstraintColumn(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact-type check on the column object when no xsi:type is requested, which is the
            // case for every call made from the constraint writer.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysPrimaryKeyConstraintColumn", "");
            // All six fields are integers or booleans converted through XmlConvert, so none needs
            // escaping.
            this.WriteElementStringRaw("IndexColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.IndexColumnID))));
            this.WriteElementStringRaw("ColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.ColumnID))));
            this.WriteElementStringRaw("KeyOrdinal", "", System.Xml.XmlConvert.ToString(((int)(o.KeyOrdinal))));
            // IsDescendingKey and IsIncludedColumn are written as true or false, right after
            // KeyOrdinal and before PartitionOrdinal.
            this.WriteElementStringRaw("IsDescendingKey", "", System.Xml.XmlConvert.ToString(((bool)(o.IsDescendingKey))));
            this.WriteElementStringRaw("IsIncludedColumn", "", System.Xml.XmlConvert.ToString(((bool)(o.IsIncludedColumn))));
            this.WriteElementStringRaw("PartitionOrdinal", "", System.Xml.XmlConvert.ToString(((int)(o.PartitionOrdinal))));
            // Closes the column element.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysCheckConstraint: the shared header with Definition, then the full-text flag,
        /// parent object and column, disabled and replication flags, and naming flags.
        /// </summary>
        private void Write26_SysCheckConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact SysCheckConstraint only, unless the dispatcher requested xsi:type.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysCheckConstraint", "");
            // Optional wrapper of SysEntry children, same null versus empty rule as the other
            // writers.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            // Check constraints carry ContainsFullTextIndexReference but none of the module flags
            // such as UsesAnsiNulls that the view and function writers include.
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            this.WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ParentObjectID))));
            // IsDisabled and IsNotForReplication appear only in this constraint layout, not in the
            // default constraint writer.
            this.WriteElementStringRaw("IsDisabled", "", System.Xml.XmlConvert.ToString(((bool)(o.IsDisabled))));
            this.WriteElementStringRaw("IsNotForReplication", "", System.Xml.XmlConvert.ToString(((bool)(o.IsNotForReplication))));
            this.WriteElementStringRaw("ParentColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.ParentColumnID))));
            this.WriteElementStringRaw("IsSystemNamed", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSystemNamed))));
            this.WriteElementStringRaw("IsTableConstraint", "", System.Xml.XmlConvert.ToString(((bool)(o.IsTableConstraint))));
            // Closes the element opened for this constraint.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysDefaultConstraint with the same layout as the check constraint writer minus
        /// IsDisabled and IsNotForReplication.
        /// </summary>
        private void Write29_SysDefaultConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Exact-type check for the direct call path.
            if ((needType == false)) {
                if ((o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint))) throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) this.WriteXsiType("SysDefaultConstraint", "");
            // Null list omits the wrapper; otherwise one SysEntry child per item.
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            if ((a_0 != null)) {
                this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia = 0; ia < ((System.Collections.ICollection)(a_0)).Count; ia++) {
                    this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(a_0[ia])), true, false);
                }
                this.WriteEndElement();
            }
            this.WriteElementString("Name", "", ((string)(o.Name)));
            this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ObjectId))));
            this.WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.PrincipalId))));
            this.WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.SchemaId))));
            this.WriteElementString("Definition", "", ((string)(o.Definition)));
            this.WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.ContainsFullTextIndexReference))));
            // ParentObjectID and ParentColumnID locate the constrained column; both are written
            // raw as integers.
            this.WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.ParentObjectID))));
            this.WriteElementStringRaw("ParentColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.ParentColumnID))));
            this.WriteElementStringRaw("IsSystemNamed", "", System.Xml.XmlConvert.ToString(((bool)(o.IsSystemNamed))));
            this.WriteElementStringRaw("IsTableConstraint", "", System.Xml.XmlConvert.ToString(((bool)(o.IsTableConstraint))));
            // Closes the default constraint element.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Dispatches a value declared as SysDefinableConstraint to the default or check constraint
        /// writer by exact run-time type, in the same way Write18_SysDefinableObject does for
        /// definable objects.
        /// </summary>
        private void Write25_SysDefinableConstraint(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint o, bool isNullable, bool needType) {
            if ((o == null)) {
                if (isNullable) this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Dispatch runs only when needType is false, reading the run-time type once.
            if ((needType == false)) {
                global::System.Type t0 = o.GetType();
                if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint))) {
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint))) {
                    // A SysDefaultConstraint is written with needType true, so its element gets
                    // xsi:type="SysDefaultConstraint".
                    this.Write29_SysDefaultConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t0 == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint))) {
                    // A SysCheckConstraint is handled the same way and receives
                    // xsi:type="SysCheckConstraint".
                    this.Write26_SysCheckConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)(o)), isNullable, true);
                    return;
                }
                else {
                    // Any other run-time type, including subclasses of the two handled classes,
                    // raises the unknown-type exception.
                    throw this.CreateUnknownTypeException(o);
                }
            }
        }
    }
}

#pragma warning restore 1591
