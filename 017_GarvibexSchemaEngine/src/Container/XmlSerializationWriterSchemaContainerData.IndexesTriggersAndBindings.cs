/*
 * Turns schema-element objects for statistics, indexes, spatial indexes, DDL triggers, rule and
 * default bindings, and assemblies into XML through the XmlSerializationWriter base class. Each
 * concrete writer follows the same steps. It handles null, rejects unexpected subclasses unless a
 * type attribute is requested, opens the element and optionally adds xsi:type. It then writes the
 * ReferencedFullTextIndexes list, the scalar fields in a fixed order and any nested list, and
 * closes the element. The three base-type writers check the runtime type and pass the object to
 * the matching concrete writer with needType set, so the output records the subtype. All writers
 * share the base class's output, so every start must be matched by an end in nesting order.
 */
namespace Garvibex.SchemaEngine.Container {
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Writes a SysStatistics as element n in namespace ns. With needType false only an exact
        /// SysStatistics is accepted. Write14_SysIndexObject calls this with needType true for
        /// statistics held as a SysIndexObject.
        /// </summary>
        void Write65_SysStatistics(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics o, bool isNullable, bool needType) {
            // A null object produces a nil element (xsi:nil) when isNullable is true, and no
            // output at all otherwise. Nothing after this point runs.
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // The exact type comparison, not an is-check, means a subclass passed with needType
            // false throws here instead of being written without an xsi:type that names its real
            // type.
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)) throw CreateUnknownTypeException(o);
            // Passing o links this open element to the WriteEndElement(o) at the end of the
            // method. The two calls must stay paired, and every child below is written between
            // them.
            WriteStartElement(n, ns, o, false, null);
            // The type attribute uses the name SysStatistics with an empty namespace, matching the
            // empty namespace given to every child element.
            if (needType) WriteXsiType(@"SysStatistics", @"");
            // The cast goes through object, so it only succeeds when the property's runtime value
            // is a List<SysEntry>. Any other list type throws InvalidCastException.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            // A null list writes no wrapper at all, while an empty list writes an empty
            // ReferencedFullTextIndexes element, so the two cases produce different output.
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    // Each entry becomes a SysEntry child with isNullable true, so a null item is
                    // kept as a nil element instead of being dropped. For two entries, the output
                    // is one wrapper holding two SysEntry children.
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // Numeric and boolean fields go through XmlConvert, which formats with invariant
            // culture; for example, a DataSpaceId of 1 becomes "1". The cast makes these four
            // reads use the SysIndexObject members.
            WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).DataSpaceId));
            WriteElementStringRaw(@"IndexID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).IndexId));
            // Text fields use the escaping WriteElementString. A null Name writes no element at
            // all rather than an empty one.
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).ObjectID));
            // StatsID is the first field that belongs to SysStatistics itself, and it is read
            // without the cast.
            WriteElementStringRaw(@"StatsID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.StatsID));
            // Booleans are written as the lowercase XML Schema forms true and false.
            WriteElementStringRaw(@"AutoCreated", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.AutoCreated));
            WriteElementStringRaw(@"UserCreated", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.UserCreated));
            WriteElementStringRaw(@"NoRecompute", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.NoRecompute));
            WriteElementStringRaw(@"HasFilter", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.HasFilter));
            // FilterDefinition is free text that may hold characters such as < or &, so it goes
            // through the escaping writer, unlike the flags around it.
            WriteElementString(@"FilterDefinition", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)o).FilterDefinition);
            WriteElementStringRaw(@"IsIndexStatistics", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsIndexStatistics));
            // StatisticsColumns follows the same null-versus-empty rule as the list above and is
            // written last, after every scalar field.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> a_17 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>)o.StatisticsColumns;
            if (a_17 != null) {
                WriteStartElement(@"StatisticsColumns", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_17).Count; ia++) {
                    // Each column goes to Write64_SysStatisticsColumn with isNullable true and
                    // needType false, so null columns become nil elements and no xsi:type is
                    // requested for the items.
                    Write64_SysStatisticsColumn(@"SysStatisticsColumn", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)a_17[ia]), true, false);
                }
                WriteEndElement();
            }
            // Closing with o rather than the parameterless overload matches the WriteStartElement
            // call that received o.
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysIndex: the shared index identity fields, then the index options, then the
        /// IndexColumns list. It is called with needType false for an exact SysIndex, or from
        /// Write14_SysIndexObject with needType true.
        /// </summary>
        void Write68_SysIndex(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Any runtime type other than SysIndex throws here when needType is false.
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysIndex", @"");
            // As in every writer here, ReferencedFullTextIndexes comes first, before the index
            // fields.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // DataSpaceID, IndexID, Name and ObjectID are read through the SysIndexObject cast and
            // written in the same order as in Write65_SysStatistics.
            WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).DataSpaceId));
            WriteElementStringRaw(@"IndexID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).IndexId));
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)o).ObjectID));
            // From here on, the fields belong to SysIndex and are read directly.
            WriteElementStringRaw(@"IsClustered", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsClustered));
            WriteElementStringRaw(@"IsUnique", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUnique));
            WriteElementStringRaw(@"IgnoreDupKey", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IgnoreDupKey));
            WriteElementStringRaw(@"IsPrimaryKey", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsPrimaryKey));
            WriteElementStringRaw(@"IsUniqueConstraint", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUniqueConstraint));
            // FillFactor is a byte, so its text is a value from 0 to 255; for example, 90 becomes
            // "90".
            WriteElementStringRaw(@"FillFactor", @"", System.Xml.XmlConvert.ToString((global::System.Byte)o.FillFactor));
            WriteElementStringRaw(@"IsPadded", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsPadded));
            WriteElementStringRaw(@"IsDisabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsDisabled));
            WriteElementStringRaw(@"IsHypothetical", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsHypothetical));
            WriteElementStringRaw(@"AllowRowLocks", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.AllowRowLocks));
            WriteElementStringRaw(@"AllowPageLocks", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.AllowPageLocks));
            WriteElementStringRaw(@"HasFilter", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.HasFilter));
            // FilterDefinition is escaped text. If it is null, the element is omitted, while
            // HasFilter just above is still written.
            WriteElementString(@"FilterDefinition", @"", o.FilterDefinition);
            WriteElementStringRaw(@"StatisticsNorecompute", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.StatisticsNorecompute));
            // The enum is turned into its XML text by Write66_DataCompression and then written as
            // an escaped string element.
            WriteElementString(@"DataCompression", @"", Write66_DataCompression(o.DataCompression));
            WriteElementStringRaw(@"IsUserIndex", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUserIndex));
            WriteElementStringRaw(@"IsColumnStore", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsColumnStore));
            // IndexColumns is the last child. A null list omits it, and an empty list writes an
            // empty IndexColumns element.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> a_31 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>)o.IndexColumns;
            if (a_31 != null) {
                WriteStartElement(@"IndexColumns", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_31).Count; ia++) {
                    // Items go to Write67_SysIndexColumn with isNullable true, so null entries are
                    // kept as nil SysIndexColumn elements.
                    Write67_SysIndexColumn(@"SysIndexColumn", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)a_31[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysSpatialIndex in this order: identity fields, index options, spatial
        /// settings, the bounding box and four grid levels. Unlike the other index writers, it
        /// reads DataSpaceId, IndexId, Name and ObjectID directly from the object, without a
        /// SysIndexObject cast.
        /// </summary>
        void Write108_SysSpatialIndex(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Only an exact SysSpatialIndex passes when no type attribute is requested.
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSpatialIndex", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementStringRaw(@"DataSpaceID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.DataSpaceId));
            WriteElementStringRaw(@"IndexID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.IndexId));
            WriteElementString(@"Name", @"", o.Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ObjectID));
            // Type is a byte and is written as its plain number, so a value of 2 is written as
            // "2".
            WriteElementStringRaw(@"Type", @"", System.Xml.XmlConvert.ToString((global::System.Byte)o.Type));
            WriteElementStringRaw(@"IsUnique", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUnique));
            WriteElementStringRaw(@"IgnoreDupKey", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IgnoreDupKey));
            WriteElementStringRaw(@"IsPrimaryKey", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsPrimaryKey));
            WriteElementStringRaw(@"IsUniqueConstraint", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUniqueConstraint));
            WriteElementStringRaw(@"FillFactor", @"", System.Xml.XmlConvert.ToString((global::System.Byte)o.FillFactor));
            WriteElementStringRaw(@"IsPadded", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsPadded));
            WriteElementStringRaw(@"IsDisabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsDisabled));
            WriteElementStringRaw(@"IsHypothetical", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsHypothetical));
            WriteElementStringRaw(@"AllowRowLocks", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.AllowRowLocks));
            WriteElementStringRaw(@"AllowPageLocks", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.AllowPageLocks));
            // SpatialIndexType goes through Write106_SpatialIndexCoordinateType.
            // TessellationScheme is already a string, so it is written escaped and omitted when
            // null.
            WriteElementString(@"SpatialIndexType", @"", Write106_SpatialIndexCoordinateType(o.SpatialIndexType));
            WriteElementString(@"TessellationScheme", @"", o.TessellationScheme);
            WriteElementStringRaw(@"HasFilter", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.HasFilter));
            WriteElementString(@"FilterDefinition", @"", o.FilterDefinition);
            // ColumnID is a single int, so this writer records one column rather than a list of
            // index columns.
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ColumnID));
            // The bounding box coordinates use XmlConvert's double formatting, which round-trips
            // the value. For example, -180.5 becomes "-180.5", and infinities become INF or -INF.
            WriteElementStringRaw(@"BoundingBoxXmin", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.BoundingBoxXmin));
            WriteElementStringRaw(@"BoundingBoxYmin", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.BoundingBoxYmin));
            WriteElementStringRaw(@"BoundingBoxXmax", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.BoundingBoxXmax));
            WriteElementStringRaw(@"BoundingBoxYmax", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.BoundingBoxYmax));
            // All four grid levels use the same Write107_SpatialIndexGridDensity conversion,
            // written from Level1 through Level4.
            WriteElementString(@"Level1Grid", @"", Write107_SpatialIndexGridDensity(o.Level1Grid));
            WriteElementString(@"Level2Grid", @"", Write107_SpatialIndexGridDensity(o.Level2Grid));
            WriteElementString(@"Level3Grid", @"", Write107_SpatialIndexGridDensity(o.Level3Grid));
            WriteElementString(@"Level4Grid", @"", Write107_SpatialIndexGridDensity(o.Level4Grid));
            // CellsPerObject is a UInt16, so its text is a value from 0 to 65535. There is no
            // nested list, so the element closes right after it.
            WriteElementStringRaw(@"CellsPerObject", @"", System.Xml.XmlConvert.ToString((global::System.UInt16)o.CellsPerObject));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a value typed as SysIndexObject by choosing the concrete writer from the exact
        /// runtime type. Each branch passes needType true, so the chosen writer adds an xsi:type
        /// naming the subtype, and then returns so nothing else is written for the object.
        /// </summary>
        void Write14_SysIndexObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                // Types are compared for equality, so the order of the branches does not matter. A
                // class derived from one of the listed types matches none of them and reaches the
                // throw.
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)) {
                }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)) {
                        // Spatial indexes go to Write108_SysSpatialIndex with the caller's n, ns
                        // and isNullable unchanged, so the element keeps the name the caller
                        // chose.
                        Write108_SysSpatialIndex(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)) {
                        // SysIndex values are forwarded the same way, now carrying xsi:type
                        // SysIndex.
                        Write68_SysIndex(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)) {
                        Write65_SysStatistics(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)) {
                        // SysXmlIndex is handed to Write16_SysXMLIndex in the same way.
                        Write16_SysXMLIndex(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o, isNullable, true);
                        return;
                    }
                    else
                        throw CreateUnknownTypeException(o);
            }
        }
        
        /// <summary>
        /// Writes a SysAssemblyDdlTrigger under the type name SysAssemblyDDLTrigger. It writes the
        /// name and ID, the trigger flags, the assembly class and method it is bound to, the
        /// execution settings, and then its event list.
        /// </summary>
        void Write50_SysAssemblyDDLTrigger(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type text is SysAssemblyDDLTrigger, spelled differently from the class
            // SysAssemblyDdlTrigger. The string, not the class name, is what appears in the XML.
            if (needType) WriteXsiType(@"SysAssemblyDDLTrigger", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // Name is escaped and left out when null, while ObjectID and the flags after it are
            // always written.
            WriteElementString(@"Name", @"", o.Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ObjectID));
            WriteElementStringRaw(@"IsDisabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsDisabled));
            WriteElementStringRaw(@"IsNotForReplication", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsNotForReplication));
            WriteElementStringRaw(@"IsInsteadOfTrigger", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsInsteadOfTrigger));
            WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.AssemblyId));
            // AssemblyClass and AssemblyMethod are strings, so each is escaped and omitted when
            // null.
            WriteElementString(@"AssemblyClass", @"", o.AssemblyClass);
            WriteElementString(@"AssemblyMethod", @"", o.AssemblyMethod);
            // NullOnNullInput and ExecuteAsPrincipalID are written by both trigger writers, in the
            // same relative order.
            WriteElementStringRaw(@"NullOnNullInput", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.NullOnNullInput));
            WriteElementStringRaw(@"ExecuteAsPrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ExecuteAsPrincipalID));
            // AssemblyDDLTriggerEvents is written last. A null list is omitted, and each event
            // goes to Write49_SysAssemblyDDLTriggerEvent with isNullable true.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> a_15 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)o.AssemblyDDLTriggerEvents;
            if (a_15 != null) {
                WriteStartElement(@"AssemblyDDLTriggerEvents", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_15).Count; ia++) {
                    Write49_SysAssemblyDDLTriggerEvent(@"SysAssemblyDDLTriggerEvent", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)a_15[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysDdlTrigger with the type name SysDDLTrigger. Definition and its SQL settings
        /// flags come before Name and ObjectID, so its child order differs from
        /// Write50_SysAssemblyDDLTrigger.
        /// </summary>
        void Write56_SysDDLTrigger(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // With needType false, a derived class throws here instead of being written as a plain
            // SysDDLTrigger.
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysDDLTrigger", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // Definition holds the trigger text and goes through the escaping writer. A null
            // Definition leaves the element out.
            WriteElementString(@"Definition", @"", o.Definition);
            WriteElementStringRaw(@"UsesAnsiNulls", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.UsesAnsiNulls));
            WriteElementStringRaw(@"UsesQuotedIdentifier", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.UsesQuotedIdentifier));
            WriteElementStringRaw(@"IsSchemaBound", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsSchemaBound));
            WriteElementStringRaw(@"ContainsFullTextIndexReference", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.ContainsFullTextIndexReference));
            WriteElementString(@"Name", @"", o.Name);
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ObjectID));
            // ParentObjectID is written here but has no counterpart in the assembly trigger
            // writer.
            WriteElementStringRaw(@"ParentObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ParentObjectID));
            WriteElementStringRaw(@"IsDisabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsDisabled));
            WriteElementStringRaw(@"IsNotForReplication", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsNotForReplication));
            WriteElementStringRaw(@"IsInsteadOfTrigger", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsInsteadOfTrigger));
            WriteElementStringRaw(@"IsRecompiled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsRecompiled));
            WriteElementStringRaw(@"NullOnNullInput", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.NullOnNullInput));
            WriteElementStringRaw(@"ExecuteAsPrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ExecuteAsPrincipalID));
            // The event list wrapper is closed before WriteEndElement(o), so it stays nested
            // inside the trigger element.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent> a_16 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>)o.DDLTriggerEvents;
            if (a_16 != null) {
                WriteStartElement(@"DDLTriggerEvents", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_16).Count; ia++) {
                    Write55_SysDDLTriggerEvent(@"SysDDLTriggerEvent", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)a_16[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Dispatches a SysDefinableEntry to its concrete writer. SysDdlTrigger is the only subtype
        /// it recognises, and any other derived type throws.
        /// </summary>
        void Write54_SysDefinableEntry(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry)) {
                }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)) {
                        // needType true makes Write56_SysDDLTrigger add xsi:type SysDDLTrigger,
                        // which records the subtype under the caller's element name.
                        Write56_SysDDLTrigger(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)(object)o, isNullable, true);
                        return;
                    }
                    else
                        throw CreateUnknownTypeException(o);
            }
        }
        
        /// <summary>
        /// Writes a SysTypeRuleBinding. After the shared ReferencedFullTextIndexes list, it writes
        /// only the user type ID and the rule object ID.
        /// </summary>
        void Write60_SysTypeRuleBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysTypeRuleBinding", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // Both IDs are ints written with invariant formatting. A value of 0 is written as "0",
            // not omitted.
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.UserTypeID));
            WriteElementStringRaw(@"RuleObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.RuleObjectID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysColumnDefaultBinding: the object and column IDs that locate the column, then
        /// DefaultObjectID.
        /// </summary>
        void Write61_SysColumnDefaultBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysColumnDefaultBinding", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // The three IDs are value types with no null case, so all three always appear, in this
            // order.
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ObjectID));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ColumnID));
            WriteElementStringRaw(@"DefaultObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.DefaultObjectID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysColumnRuleBinding. It has the same shape as Write61_SysColumnDefaultBinding,
        /// with RuleObjectID in place of DefaultObjectID.
        /// </summary>
        void Write62_SysColumnRuleBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysColumnRuleBinding", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ObjectID));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.ColumnID));
            WriteElementStringRaw(@"RuleObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.RuleObjectID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a SysTypeDefaultBinding: UserTypeID followed by DefaultObjectID, mirroring the
        /// fields of Write60_SysTypeRuleBinding.
        /// </summary>
        void Write119_SysTypeDefaultBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysTypeDefaultBinding", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteElementStringRaw(@"UserTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.UserTypeID));
            WriteElementStringRaw(@"DefaultObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.DefaultObjectID));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Dispatches a SysBinding to one of four binding writers by exact runtime type. Each
        /// branch forwards n, ns and isNullable unchanged with needType true, so the element
        /// carries an xsi:type naming the binding kind. An unlisted subtype throws
        /// CreateUnknownTypeException.
        /// </summary>
        void Write59_SysBinding(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysBinding o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysBinding)) {
                }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)) {
                        Write119_SysTypeDefaultBinding(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)(object)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)) {
                        Write62_SysColumnRuleBinding(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)(object)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)) {
                        Write61_SysColumnDefaultBinding(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)(object)o, isNullable, true);
                        return;
                    }
                    else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)) {
                        Write60_SysTypeRuleBinding(n, ns, (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)(object)o, isNullable, true);
                        return;
                    }
                    else
                        throw CreateUnknownTypeException(o);
            }
        }
        
        /// <summary>
        /// Writes a SysAssembly in this order: name and IDs, CLR name, permission set, visibility,
        /// the raw assembly bytes as base64, and then its list of assembly references.
        /// </summary>
        void Write71_SysAssembly(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly o, bool isNullable, bool needType) {
            if ((object)(o) == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAssembly", @"");
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.ReferencedFullTextIndexes;
            if (a_0 != null) {
                WriteStartElement(@"ReferencedFullTextIndexes", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_0).Count; ia++) {
                    Write133_SysEntry(@"SysEntry", @"", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia]), true, false);
                }
                WriteEndElement();
            }
            // Name and ClrName are escaped strings and are left out when null. PrincipalID and
            // AssemblyID are always written.
            WriteElementString(@"Name", @"", o.Name);
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.PrincipalID));
            WriteElementStringRaw(@"AssemblyID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)o.AssemblyID));
            WriteElementString(@"ClrName", @"", o.ClrName);
            // PermissionSet is an enum converted to text by Write69_AssemblyPermissionSet.
            WriteElementString(@"PermissionSet", @"", Write69_AssemblyPermissionSet(o.PermissionSet));
            WriteElementStringRaw(@"IsVisible", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsVisible));
            // FromByteArrayBase64 encodes Content as base64, whose characters need no escaping, so
            // it can be written raw. For example, the bytes 1, 2, 3 become "AQID".
            WriteElementStringRaw(@"Content", @"", FromByteArrayBase64(((global::System.Byte[])o.Content)));
            WriteElementStringRaw(@"IsUserDefined", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.IsUserDefined));
            // AssemblyReferences follows the usual list rule: null omits the wrapper and empty
            // writes an empty one. Each item goes to Write70_SysAssemblyReference with isNullable
            // true.
            global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> a_16 = (global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>)o.AssemblyReferences;
            if (a_16 != null) {
                WriteStartElement(@"AssemblyReferences", @"", null, false);
                for (int ia = 0; ia < ((global::System.Collections.ICollection)a_16).Count; ia++) {
                    Write70_SysAssemblyReference(@"SysAssemblyReference", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)a_16[ia]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
    }
}
