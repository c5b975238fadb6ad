/*
 * Turns schema element objects into XML through the XmlSerializationWriter helpers of the base
 * class, with one Write method per element type and one per enumeration. Each object writer takes
 * an element name n, a namespace ns, the object, an isNullable flag and a needType flag. A null
 * object yields an xsi:nil element only when isNullable is set. Otherwise the runtime type must
 * match exactly unless needType is set. Write9_SysObject and Write11_SysAttachableProperty choose
 * the concrete writer by runtime type and call it with needType true, so the element carries an
 * xsi:type attribute. Scalar members become child elements in a fixed order, and enums go through
 * string-mapping methods that throw on undefined values.
 */
namespace Garvibex.SchemaEngine.Container {
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Writes one trigger-event object as an element holding EventType, IsFirst and IsLast
        /// children, in that order. A dispatcher calls it with needType true; a caller whose
        /// declared type is already exact calls it with needType false.
        /// </summary>
        private void Write49_SysAssemblyDDLTriggerEvent(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent o, bool isNullable, bool needType) {
            // A null object writes nothing when isNullable is false, and an empty element marked
            // xsi:nil when it is true. In either case no children follow and the method returns.
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            // The check compares exact types, so a subclass instance passed with needType false
            // throws here. It is not written with only this class's members.
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)) {
                throw this.CreateUnknownTypeException(o);
            }
            // Passing o here, and again to WriteEndElement(o), lets the base class track the
            // object while its element is open, so the two calls must stay paired. The false
            // argument asks for no prefixed name, and null supplies no extra namespace
            // declarations.
            this.WriteStartElement(n, ns, o, false, null);
            // The xsi:type value names the class in the empty namespace. This lets a reader
            // recover the concrete type when the element name belongs to a base type.
            if (needType) WriteXsiType("SysAssemblyDDLTriggerEvent", "");
            {
                // Write48_DDLTriggerEvent turns the enum into text, and WriteElementString writes
                // it through the escaping path.
                this.WriteElementString("EventType", "", this.Write48_DDLTriggerEvent(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)o).EventType));
                // XmlConvert.ToString on a bool gives "true" or "false", which contains no markup
                // characters, so the raw variant can skip escaping. IsLast on the next line
                // follows the same pattern.
                this.WriteElementStringRaw("IsFirst", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)o).@IsFirst)));
                this.WriteElementStringRaw("IsLast", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)o).@IsLast)));
            }
            // Closes the element opened above and ends the tracking of o. Any member written after
            // this line would land outside the element.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps each XmlIndexSecondaryType member to the fixed text stored in the XML. For example,
        /// PathSecondaryXmlIndex becomes "PathSecondaryXMLIndex" with XML in capitals, so the text
        /// is not simply the member name. Editing a literal changes the stored format.
        /// </summary>
        private string Write15_XMLIndexSecondaryType(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.None: s = @"None"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.PathSecondaryXmlIndex: s = @"PathSecondaryXMLIndex"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.ValueSecondaryXmlIndex: s = @"ValueSecondaryXMLIndex"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.PropertySecondaryXmlIndex: s = @"PropertySecondaryXMLIndex"; break;
                // Catches any value not listed, such as an integer cast to the enum type that
                // matches no member. It formats the value as a long in invariant culture, so an
                // undefined 99 becomes "99", and reports it through the base class exception
                // together with the type-name text.
                default: throw this.CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.XMLIndexSecondaryType");
            }
            return s;
        }
        
        /// <summary>
        /// Converts a DatabaseObjectClass value to the text stored in the Class element of
        /// SysExtendedProperty and SysPermission. An undefined value throws rather than being
        /// written as a number.
        /// </summary>
        private string Write12_DatabaseObjectClass(global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.None: s = @"None"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Database: s = @"Database"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ObjectOrColumn: s = @"ObjectOrColumn"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Parameter: s = @"Parameter"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema: s = @"Schema"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal: s = @"DatabasePrincipal"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Assembly: s = @"Assembly"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Type: s = @"Type"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Index: s = @"Index"; break;
                // Two members change case in their text: XmlSchemaCollection becomes
                // "XMLSchemaCollection" here, and SqlServer2000ModuleDefinition becomes
                // "SQLServer2000ModuleDefinition" further down. A reader that matches on these
                // strings needs the same spelling.
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.XmlSchemaCollection: s = @"XMLSchemaCollection"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.MessageType: s = @"MessageType"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ServiceContract: s = @"ServiceContract"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Service: s = @"Service"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RemoteServiceBinding: s = @"RemoteServiceBinding"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Route: s = @"Route"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DataSpace: s = @"DataSpace"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.PartitionFunction: s = @"PartitionFunction"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabaseFile: s = @"DatabaseFile"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextCatalog: s = @"FullTextCatalog"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SymmetricKey: s = @"SymmetricKey"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Certificate: s = @"Certificate"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.AsymmetricKey: s = @"AsymmetricKey"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.PlanGuide: s = @"PlanGuide"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextStopList: s = @"FullTextStopList"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextPropertyList: s = @"FullTextPropertyList"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExtendedProperty: s = @"ExtendedProperty"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Permission: s = @"Permission"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Credential: s = @"Credential"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.TypeBinding: s = @"TypeBinding"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnBinding: s = @"ColumnBinding"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RoleMember: s = @"RoleMember"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SqlServer2000ModuleDefinition: s = @"SQLServer2000ModuleDefinition"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ServiceContractUsage: s = @"ServiceContractUsage"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextIndex: s = @"FullTextIndex"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Dependency: s = @"Dependency"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnDependency: s = @"ColumnDependency"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.BrokerPriority: s = @"BrokerPriority"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.AssemblyFile: s = @"AssemblyFile"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalDataSource: s = @"ExternalDataSource"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalFileFormat: s = @"ExternalFileFormat"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalTable: s = @"ExternalTable"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RemoteDatabase: s = @"RemoteDatabase"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SecurityPolicy: s = @"SecurityPolicy"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnEncryptionKey: s = @"ColumnEncryptionKey"; break;
                case global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnMasterKey: s = @"ColumnMasterKey"; break;
                // Reached by any value missing from the cases above. If a member is added to the
                // enum without a case here, writing that member throws.
                default: throw this.CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass");
            }
            return s;
        }
        
        /// <summary>
        /// Writes a value typed as SysObject by handing it to the writer for its exact runtime
        /// class. Type dispatch runs only when needType is false. In that case each listed subclass
        /// goes to its own WriteN method with needType true, and an unlisted class throws. When
        /// needType is true, or the runtime type is SysObject itself, control reaches the end after
        /// the null check without calling another writer.
        /// </summary>
        private void Write9_SysObject(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysObject o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            // The comparison uses the exact runtime type rather than an is-test, so branch order
            // does not decide which writer wins. For example, a class deriving from SysConstraint
            // is matched only by its own branch, never by the SysConstraint branch.
            if (!needType) {
                System.Type t = o.GetType();
                // This branch matches the base class itself and is left empty, so control falls
                // out of the chain.
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysObject)) {
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence)) {
                    // The element name, namespace and isNullable pass through unchanged. needType
                    // true makes the target add xsi:type and skip its own exact-type check. Each
                    // branch returns straight away, so only one writer runs per object.
                    this.Write122_SysSequence(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)) {
                    this.Write63_SysServiceQueue(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)) {
                    this.Write38_SysAggregateFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)) {
                    this.Write34_SysAssemblyProgrammableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)) {
                    this.Write42_SysAssemblyTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)) {
                    this.Write40_SysAssemblyScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)) {
                    this.Write35_SysAssemblyStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)) {
                    // Intermediate classes such as SysTableChildObject, SysConstraint,
                    // SysDefinableConstraint and SysDefinableObject have their own branches. A
                    // direct instance of one of them is therefore written by its own writer, not
                    // by a subclass writer.
                    this.Write21_SysTableChildObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)) {
                    this.Write51_SysTableChildDefinableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)) {
                    this.Write53_SysDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)) {
                    this.Write47_SysAssemblyDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysConstraint)) {
                    this.Write22_SysConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)) {
                    this.Write32_SysForeignKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)) {
                    this.Write28_SysUniqueConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)) {
                    this.Write25_SysDefinableConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)) {
                    this.Write29_SysDefaultConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)) {
                    this.Write26_SysCheckConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)) {
                    this.Write24_SysPrimaryKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject)) {
                    this.Write18_SysDefinableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)) {
                    this.Write130_SysUserSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)) {
                    this.Write129_SysSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)) {
                    this.Write44_SysTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)) {
                    this.Write43_SysInlineTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)) {
                    this.Write39_SysScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)) {
                    this.Write37_SysView(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)) {
                    this.Write36_SysReplicationFilterProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)) {
                    this.Write33_SysStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)) {
                    this.Write20_SysRule(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)) {
                    this.Write19_SysDefault(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)) {
                    this.Write17_SysSynonym(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)) {
                    this.Write10_SysTable(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)o), isNullable, true);
                    return;
                }
                else {
                    // Reached by any runtime type not listed above, including any new subclass of
                    // SysObject. Each such class needs a branch here pointing at a matching
                    // writer, or writing it through this method throws.
                    throw this.CreateUnknownTypeException(o);
                }
            }
        }
        /// <summary>
        /// Writes an extended property: the optional ReferencedFullTextIndexes list first, then
        /// Class, MajorID, MinorID, Name and Value. The first four of these come in the same order
        /// that the SysPermission writer uses for its matching leading members.
        /// </summary>
        private void Write13_SysExtendedProperty(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)) {
                throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysExtendedProperty", "");
            {
                // The list is read once into a local. A null list writes no wrapper element at
                // all, while an empty list writes an empty ReferencedFullTextIndexes element, so
                // the output tells the two cases apart.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = ((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).@ReferencedFullTextIndexes);
                if (((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)a) != null) {
                    this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                    // Count is read on each pass through the ICollection interface. Items are
                    // written by index in list order, each as an element named SysEntry.
                    for (int ia = 0; ia < ((System.Collections.ICollection)a).Count; ia++) {
                        // Every entry is handed to Write133_SysEntry with isNullable true and
                        // needType false. For the writers in this file, those flags mean a null
                        // object becomes an xsi:nil element and a non-null one must match its
                        // declared type exactly.
                        this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    // Closes the wrapper opened above without passing an object, matching the
                    // four-argument WriteStartElement that tracked none.
                    this.WriteEndElement();
                }
                // Class goes through Write12_DatabaseObjectClass. An undefined Class value
                // therefore throws here, after the list has already been written into the open
                // element.
                this.WriteElementString("Class", "", this.Write12_DatabaseObjectClass(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).Class));
                // The int IDs are written as culture-free decimal text. For example, MajorID 1045
                // becomes "1045", and a negative value keeps its leading minus sign; MinorID
                // follows the same rule.
                this.WriteElementStringRaw("MajorID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).@MajorID)));
                this.WriteElementStringRaw("MinorID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).@MinorID)));
                this.WriteElementString("Name", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).@Name);
                // Value is typed as object, so it goes to Write1_Object under the element name
                // Value, with isNullable and needType both false.
                this.Write1_Object("Value", "", ((global::System.Object)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o).@Value), false, false);
            }
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a permission. It first writes the same leading members as SysExtendedProperty,
        /// then GranteePrincipalID, PermissionName and State, with State mapped to text by
        /// Write78_DatabasePermissionState.
        /// </summary>
        private void Write79_SysPermission(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            // Applies the same exact-type rule as the other writers. Write11_SysAttachableProperty
            // reaches this method with needType true, which skips this check and adds xsi:type
            // "SysPermission".
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)) {
                throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysPermission", "");
            {
                // As in the extended property writer, a null list omits the wrapper element and an
                // empty list writes it empty.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = ((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).@ReferencedFullTextIndexes);
                if (((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)a) != null) {
                    this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                    for (int ia = 0; ia < ((System.Collections.ICollection)a).Count; ia++) {
                        this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    this.WriteEndElement();
                }
                // An undefined Class value throws inside Write12_DatabaseObjectClass, after the
                // list and the opening tag are already written.
                this.WriteElementString("Class", "", this.Write12_DatabaseObjectClass(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).Class));
                this.WriteElementStringRaw("MajorID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).@MajorID)));
                this.WriteElementStringRaw("MinorID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).@MinorID)));
                // GranteePrincipalID follows MinorID directly. The order of these calls fixes the
                // child order, so moving a call moves its element in the output.
                this.WriteElementStringRaw("GranteePrincipalID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).@GranteePrincipalID)));
                this.WriteElementString("PermissionName", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).@PermissionName);
                // State is written last, as text returned by Write78_DatabasePermissionState,
                // through the escaping WriteElementString path.
                this.WriteElementString("State", "", this.Write78_DatabasePermissionState(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o).State));
            }
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a column master key as four children in order: Name, ColumnMasterKeyId as decimal
        /// text, KeyStoreProviderName and KeyPath. Unlike the extended property, permission and XML
        /// index writers, it writes no ReferencedFullTextIndexes list.
        /// </summary>
        private void Write147_SysColumnMasterKey(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)) {
                throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysColumnMasterKey", "");
            {
                this.WriteElementString("Name", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)o).@Name);
                // This is the only number in the element. XmlConvert gives invariant decimal text,
                // so the same id produces the same text whatever the current culture is.
                this.WriteElementStringRaw("ColumnMasterKeyId", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)o).@ColumnMasterKeyId)));
                this.WriteElementString("KeyStoreProviderName", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)o).@KeyStoreProviderName);
                this.WriteElementString("KeyPath", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)o).@KeyPath);
            }
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a column encryption key: Name, then ColumnEncryptionKeyId, then a
        /// ColumnEncryptionKeyValues wrapper holding one child element per value.
        /// </summary>
        private void Write148_SysColumnEncryptionKey(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)) {
                throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysColumnEncryptionKey", "");
            {
                this.WriteElementString("Name", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)o).@Name);
                this.WriteElementStringRaw("ColumnEncryptionKeyId", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)o).@ColumnEncryptionKeyId)));
                {
                    // A null value list writes no wrapper element, and an empty list writes an
                    // empty wrapper.
                    System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue> a = ((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)o).@ColumnEncryptionKeyValues);
                    if (((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue>)a) != null) {
                        this.WriteStartElement("ColumnEncryptionKeyValues", "", null, false);
                        for (int ia = 0; ia < ((System.Collections.ICollection)a).Count; ia++) {
                            // Each item becomes an element named SysColumnEncryptionKeyValue.
                            // Every item is passed isNullable true and needType false, and items
                            // are written in list order.
                            this.Write16_SysColumnEncryptionKeyValue("SysColumnEncryptionKeyValue", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue)a[ia]), true, false);
                        }
                        this.WriteEndElement();
                    }
                }
            }
            // Closes the key element only after the inner wrapper has been closed, so the nesting
            // in the output matches the nesting of the start calls.
            this.WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a value declared as SysAttachableProperty by its exact runtime type.
        /// SysPermission and SysExtendedProperty go to their own writers with needType true, any
        /// other subclass throws, and the base class itself matches an empty branch.
        /// </summary>
        private void Write11_SysAttachableProperty(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                // Empty branch: a direct SysAttachableProperty instance falls through, and the
                // method ends without calling another writer.
                if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty)) {
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)) {
                    // Returns right after the call, so nothing past the chain runs for a
                    // dispatched object.
                    this.Write79_SysPermission(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)o), isNullable, true);
                    return;
                }
                else if (t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)) {
                    this.Write13_SysExtendedProperty(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)o), isNullable, true);
                    return;
                }
                else {
                    // Any subclass of SysAttachableProperty that is added later needs a branch
                    // above, or writing it through this method throws.
                    throw this.CreateUnknownTypeException(o);
                }
            }
        }
        /// <summary>
        /// Writes an XML index: the ReferencedFullTextIndexes list, then the index settings as
        /// child elements in a fixed order ending with ColumnID. Several element names differ from
        /// the property names (DataSpaceId becomes DataSpaceID, IndexId becomes IndexID). The
        /// quoted names, not the property names, set the XML.
        /// </summary>
        private void Write16_SysXMLIndex(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable)
                    this.WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)) {
                throw this.CreateUnknownTypeException(o);
            }
            this.WriteStartElement(n, ns, o, false, null);
            // The xsi:type value is "SysXMLIndex", with XML in capitals, while the class is
            // SysXmlIndex. The string, not the class name, appears in the output.
            if (needType) WriteXsiType("SysXMLIndex", "");
            {
                // A null list writes nothing, and an empty list writes an empty wrapper, as in the
                // other writers.
                System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> a = ((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@ReferencedFullTextIndexes);
                if (((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)a) != null) {
                    this.WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                    for (int ia = 0; ia < ((System.Collections.ICollection)a).Count; ia++) {
                        this.Write133_SysEntry("SysEntry", "", ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)a[ia]), true, false);
                    }
                    this.WriteEndElement();
                }
                // Integer settings such as DataSpaceID, IndexID and ObjectID use the raw path,
                // because XmlConvert decimal text needs no escaping.
                this.WriteElementStringRaw("DataSpaceID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@DataSpaceId)));
                this.WriteElementStringRaw("IndexID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@IndexId)));
                this.WriteElementString("Name", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@Name);
                this.WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@ObjectID)));
                this.WriteElementStringRaw("IsUnique", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@IsUnique)));
                this.WriteElementStringRaw("IgnoreDupKey", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@IgnoreDupKey)));
                // FillFactor is written as a byte in decimal, so its text always lies between 0
                // and 255; a fill factor of 90 is written as "90".
                this.WriteElementStringRaw("FillFactor", "", System.Xml.XmlConvert.ToString(((byte)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@FillFactor)));
                this.WriteElementStringRaw("IsPadded", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@IsPadded)));
                this.WriteElementStringRaw("IsDisabled", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@IsDisabled)));
                this.WriteElementStringRaw("AllowRowLocks", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@AllowRowLocks)));
                this.WriteElementStringRaw("AllowPageLocks", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@AllowPageLocks)));
                this.WriteElementStringRaw("UsingXmlIndexID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@UsingXmlIndexID)));
                // SecondaryType is mapped by Write15_XMLIndexSecondaryType. An undefined value
                // therefore throws after the earlier children are already written into the open
                // element.
                this.WriteElementString("SecondaryType", "", this.Write15_XMLIndexSecondaryType(((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).SecondaryType));
                // HasFilter and FilterDefinition are both written on every call; neither depends
                // on the value of the other.
                this.WriteElementStringRaw("HasFilter", "", System.Xml.XmlConvert.ToString(((bool)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@HasFilter)));
                // FilterDefinition goes through the escaping variant, so characters such as < or &
                // in the filter text are escaped rather than breaking the XML.
                this.WriteElementString("FilterDefinition", "", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@FilterDefinition);
                this.WriteElementStringRaw("ColumnID", "", System.Xml.XmlConvert.ToString(((int)((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)o).@ColumnID)));
            }
            // Closes the index element and ends the tracking of o that WriteStartElement began.
            this.WriteEndElement(o);
        }
    }
}
