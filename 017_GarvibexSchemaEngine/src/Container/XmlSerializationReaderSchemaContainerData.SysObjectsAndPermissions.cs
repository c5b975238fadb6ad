/*
 * Turns XML into the schema engine's metadata objects during deserialization: DDL trigger event
 * records, extended properties and permissions. It also handles the abstract SysObject and
 * SysAttachableProperty bases, whose readers build nothing themselves and only pass control to the
 * concrete reader named by the element's xsi:type attribute. Each concrete reader follows the same
 * sequence: an optional type check, an optional nil check, construction with defaults, reporting
 * of stray attributes, and then a loop over child elements that matches each by local name and
 * namespace and fills one property. Text values are converted by the two enum mapping methods
 * here, by XmlConvert, or by other readers of the same partial class. All methods work on the base
 * class's single XmlReader, and each leaves it positioned just past the element it consumed.
 */
#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Collections.Generic;
    using System.Xml;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Builds a SysAssemblyDDLTriggerEvent from the current element. When isNullable is set, an
        /// xsi:nil element yields null. When checkType is set, the element must have no xsi:type or
        /// exactly this type; anything else throws. The children EventType, IsFirst and IsLast may
        /// come in any order, each at most once. A second EventType, for example, is not an error:
        /// it goes to UnknownNode and its value is dropped, so the first one wins.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent Read49_SysAssemblyDDLTriggerEvent(bool isNullable, bool checkType) {
            // GetXsiType reads the element's xsi:type attribute, or gives null when the attribute
            // is absent. Callers that have already dispatched on the type pass checkType false, so
            // the attribute is not read again.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // ReadNull reports whether the element is marked xsi:nil as true.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // The names are compared by reference, not by value. A match requires the id fields to
            // be the same string instances the reader returns, as happens with names atomized in
            // the reader's NameTable. A missing xsi:type passes. Any other type name throws, so
            // this reader never accepts a derived type.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id212_SysAssemblyDDLTriggerEvent) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            // The nil test comes after the type test, so an element with an unknown xsi:type
            // throws even when it is marked nil.
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent();
            // There is one flag per child, in the order EventType, IsFirst, IsLast. A set flag
            // makes any later repeat of that child fall through to UnknownNode.
            bool[] paramsRead = new bool[3];
            // The type has no attribute-mapped members, so every attribute other than a namespace
            // declaration is reported as unknown and otherwise ignored.
            while (this.Reader.MoveToNextAttribute()) {
                if (!base.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            // This moves the reader back from the last attribute onto the element itself, so that
            // IsEmptyElement and ReadStartElement act on the element.
            this.Reader.MoveToElement();
            // An empty tag such as <SysAssemblyDDLTriggerEvent/> yields an object holding only its
            // constructor defaults. Skip steps past the tag so the caller sees the next sibling.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            // These are the counters CheckReaderCount uses to tell whether each pass of the loop
            // moved the reader forward.
            int whileIterations15 = 0;
            int readerCount15 = base.ReaderCount;
            // The loop ends at this element's closing tag, or at None if the input runs out first.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if (!paramsRead[0] && ((object) this.Reader.LocalName == (object)this.id177_EventType) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // The element text is handed to Read48_DDLTriggerEvent to become the enum
                        // value.
                        o.EventType = this.Read48_DDLTriggerEvent(this.Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)this.id178_IsFirst) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // XmlConvert.ToBoolean accepts true, false, 1 and 0, with surrounding
                        // whitespace allowed. Text such as "True" or "yes" throws a
                        // FormatException.
                        o.IsFirst = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)this.id179_IsLast) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.IsLast = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else {
                        // This branch is reached by unexpected element names, by the right names
                        // in another namespace, and by repeats of children already read.
                        this.UnknownNode((object)o, ":EventType, :IsFirst, :IsLast");
                    }
                }
                else {
                    // Non-element nodes met between children, such as stray text, are reported
                    // here.
                    this.UnknownNode((object)o, ":EventType, :IsFirst, :IsLast");
                }
                // MoveToContent skips whitespace, comments and processing instructions, so the
                // next test sees an element or an end tag.
                this.Reader.MoveToContent();
                // This throws when the reader has not advanced since the previous pass, which
                // stops a loop that would otherwise never end.
                this.CheckReaderCount(ref whileIterations15, ref readerCount15);
            }
            // Consumes the closing tag, leaving the reader just past this element for the caller.
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Converts element text to XmlIndexSecondaryType by exact, case-sensitive comparison. The
        /// XML spelling uses "XMLIndex" while the enum members use "XmlIndex", so
        /// "PathSecondaryXmlIndex" is not accepted. That text, an empty string or any other
        /// unlisted value throws through CreateUnknownConstantException rather than falling back to
        /// None.
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType Read15_XMLIndexSecondaryType(string s) {
            switch (s) {
                case @"None": return Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.None;
                case @"PathSecondaryXMLIndex": return Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.PathSecondaryXmlIndex;
                case @"ValueSecondaryXMLIndex": return Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.ValueSecondaryXmlIndex;
                case @"PropertySecondaryXMLIndex": return Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType.PropertySecondaryXmlIndex;
                default: throw this.CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType));
            }
        }

        /// <summary>
        /// Converts element text to DatabaseObjectClass, one case per accepted name. Matching is
        /// exact and case-sensitive, and some XML names differ in case from their members. For
        /// example, "XMLSchemaCollection" gives XmlSchemaCollection and
        /// "SQLServer2000ModuleDefinition" gives SqlServer2000ModuleDefinition, while
        /// "XmlSchemaCollection" throws. The Class child of both extended properties and
        /// permissions is read through this method.
        /// </summary>
        private Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass Read12_DatabaseObjectClass(string s) {
            switch (s) {
                case @"None": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.None;
                case @"Database": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Database;
                case @"ObjectOrColumn": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ObjectOrColumn;
                case @"Parameter": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Parameter;
                case @"Schema": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Schema;
                case @"DatabasePrincipal": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabasePrincipal;
                case @"Assembly": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Assembly;
                case @"Type": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Type;
                case @"Index": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Index;
                case @"XMLSchemaCollection": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.XmlSchemaCollection;
                case @"MessageType": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.MessageType;
                case @"ServiceContract": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ServiceContract;
                case @"Service": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Service;
                case @"RemoteServiceBinding": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RemoteServiceBinding;
                case @"Route": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Route;
                case @"DataSpace": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DataSpace;
                case @"PartitionFunction": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.PartitionFunction;
                case @"DatabaseFile": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.DatabaseFile;
                case @"FullTextCatalog": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextCatalog;
                case @"SymmetricKey": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SymmetricKey;
                case @"Certificate": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Certificate;
                case @"AsymmetricKey": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.AsymmetricKey;
                case @"PlanGuide": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.PlanGuide;
                case @"FullTextStopList": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextStopList;
                case @"FullTextPropertyList": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextPropertyList;
                case @"ExtendedProperty": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExtendedProperty;
                case @"Permission": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Permission;
                case @"Credential": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Credential;
                case @"TypeBinding": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.TypeBinding;
                case @"ColumnBinding": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnBinding;
                case @"RoleMember": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RoleMember;
                case @"SQLServer2000ModuleDefinition": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SqlServer2000ModuleDefinition;
                case @"ServiceContractUsage": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ServiceContractUsage;
                case @"FullTextIndex": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.FullTextIndex;
                case @"Dependency": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.Dependency;
                case @"ColumnDependency": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnDependency;
                case @"BrokerPriority": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.BrokerPriority;
                case @"AssemblyFile": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.AssemblyFile;
                case @"ExternalDataSource": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalDataSource;
                case @"ExternalFileFormat": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalFileFormat;
                case @"ExternalTable": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ExternalTable;
                case @"RemoteDatabase": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.RemoteDatabase;
                case @"SecurityPolicy": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.SecurityPolicy;
                case @"ColumnEncryptionKey": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnEncryptionKey;
                case @"ColumnMasterKey": return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnMasterKey;
                // Text that matches no case raises an exception naming both the value and the enum
                // type; no default member is returned.
                default: throw this.CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass));
            }
        }

        /// <summary>
        /// SysObject is never instantiated here. The method checks the nil and type rules and then
        /// hands the element to the reader for the concrete type named by xsi:type, passing
        /// isNullable through and checkType false, since the type is already settled. For example,
        /// xsi:type="SysTable" in the id2_Item namespace goes to Read10_SysTable, and "SysView"
        /// goes to Read37_SysView. The type names are all distinct, so at most one branch can
        /// match.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysObject Read9_SysObject(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // No xsi:type, or an xsi:type naming SysObject itself, takes this empty branch and
            // falls through to the nil check and the abstract-type exception below.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id68_SysObject) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id69_SysSequence) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                // Each delegating branch returns the derived reader's result directly. Nothing
                // after the type test runs for these types.
                return this.Read122_SysSequence(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id70_SysServiceQueue) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read63_SysServiceQueue(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id71_SysAggregateFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read38_SysAggregateFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id72_SysAssemblyProgrammableObject) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read34_SysAssemblyProgrammableObject(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id73_SysAssemblyTableFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read42_SysAssemblyTableFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id74_SysAssemblyScalarFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read40_SysAssemblyScalarFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id75_SysAssemblyStoredProcedure) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read35_SysAssemblyStoredProcedure(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id76_SysTableChildObject) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read21_SysTableChildObject(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id77_SysTableChildDefinableObject) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read51_SysTableChildDefinableObject(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id78_SysDMLTrigger) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read53_SysDMLTrigger(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id79_SysAssemblyDMLTrigger) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read47_SysAssemblyDMLTrigger(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id80_SysConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read22_SysConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id81_SysForeignKeyConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read32_SysForeignKeyConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id82_SysUniqueConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read28_SysUniqueConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id83_SysDefinableConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read25_SysDefinableConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id84_SysDefaultConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read29_SysDefaultConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id85_SysCheckConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read26_SysCheckConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id86_SysPrimaryKeyConstraint) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read24_SysPrimaryKeyConstraint(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id87_SysDefinableObject) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read18_SysDefinableObject(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id88_SysUserSystemStoredProcedure) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read130_SysUserSystemStoredProcedure(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id89_SysSystemStoredProcedure) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read129_SysSystemStoredProcedure(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id90_SysTableFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read44_SysTableFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id91_SysInlineTableFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read43_SysInlineTableFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id92_SysScalarFunction) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read39_SysScalarFunction(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id93_SysView) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read37_SysView(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id94_SysReplicationFilterProcedure) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read36_SysReplicationFilterProcedure(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id95_SysStoredProcedure) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read33_SysStoredProcedure(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id96_SysRule) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read20_SysRule(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id97_SysDefault) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read19_SysDefault(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id98_SysSynonym) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read17_SysSynonym(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id99_SysTable) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                // The type names matched here are the only concrete types this reader can produce;
                // a new subclass needs its own branch to be readable through SysObject.
                return this.Read10_SysTable(isNullable, false);
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            // This is reached only with no usable concrete xsi:type, or with checkType false. A
            // nil element then gives null, and any other element throws because SysObject is
            // abstract.
            if (isNull) return null;
            throw this.CreateAbstractTypeException(@"SysObject", @"");
        }

        /// <summary>
        /// Builds a SysExtendedProperty from its children: ReferencedFullTextIndexes, Class,
        /// MajorID, MinorID, Name and Value. The ReferencedFullTextIndexes list is filled in place:
        /// entries are added to the list the constructor produced, and the property is never
        /// assigned. The scalar children are each taken at most once, in any order. An empty
        /// element returns the object with its constructor defaults.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty Read13_SysExtendedProperty(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id67_SysExtendedProperty) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_96_0_1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.ReferencedFullTextIndexes;
            // There are six flags, indexed by position in the child list. Slot 0 is never set
            // because the ReferencedFullTextIndexes wrapper is allowed to appear more than once.
            bool[] paramsRead = new bool[6];
            while (this.Reader.MoveToNextAttribute()) {
                if (!base.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations19 = 0;
            int readerCount19 = base.ReaderCount;
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // This test has no paramsRead guard, so if two ReferencedFullTextIndexes
                    // wrappers appear, both append to the same list and their entries end up in
                    // document order.
                    if (((object) this.Reader.LocalName == (object)this.id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // A wrapper marked xsi:nil adds nothing and leaves the existing list
                        // unchanged.
                        if (!ReadNull()) {
                            // The property is read again for each wrapper. The cast requires a
                            // List<SysEntry> instance; any other list type would throw
                            // InvalidCastException here.
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_96_0_1_tmp = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.ReferencedFullTextIndexes;
                            // When the property is null or the wrapper is empty, as in
                            // <ReferencedFullTextIndexes/>, the whole wrapper is skipped and
                            // nothing is added.
                            if ((a_96_0_1_tmp == null) || this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                            this.Reader.ReadStartElement();
                            this.Reader.MoveToContent();
                            int whileIterations20 = 0;
                            int readerCount20 = base.ReaderCount;
                            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                    if (((object) this.Reader.LocalName == (object)this.id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                                        if ((a_96_0_1_tmp == null)) {
                                            this.Reader.Skip();
                                        }
                                        else {
                                        // Each SysEntry child is read with the nullable and type
                                        // checks on, and the result is appended. The list order
                                        // therefore follows the XML order, e.g. three SysEntry
                                        // elements give three items in the same sequence.
                                        a_96_0_1_tmp.Add(this.Read133_SysEntry(true, true));
                                        }
                                    }
                                    else {
                                        // Other elements inside the wrapper are reported with no
                                        // owning object and SysEntry as the only expected name;
                                        // they add nothing to the list.
                                        this.UnknownNode(null, @":SysEntry");
                                    }
                                }
                                else {
                                    this.UnknownNode(null, @":SysEntry");
                                }
                                this.Reader.MoveToContent();
                                // The inner loop keeps its own progress counters, separate from
                                // those of the outer loop.
                                this.CheckReaderCount(ref whileIterations20, ref readerCount20);
                            }
                            // Consumes the wrapper's closing tag and returns to the outer child
                            // loop.
                            ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)this.id270_Class) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Unrecognized Class text throws from Read12_DatabaseObjectClass and ends
                        // the whole read.
                        o.Class = this.Read12_DatabaseObjectClass(this.Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)this.id271_MajorID) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // XmlConvert.ToInt32 parses with invariant rules: "2147483648" throws
                        // OverflowException and "1.5" throws FormatException.
                        o.MajorID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)this.id272_MinorID) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.MinorID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)this.id5_Name) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Name is taken as the element's plain text. ReadElementString throws if
                        // the element contains child elements.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)this.id267_Value) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // Value is not read as text. It goes through Read1_Object with isNullable
                        // false and checkType true, so the element may carry structured or typed
                        // content.
                        o.Value = this.Read1_Object(false, true);
                        paramsRead[5] = true;
                    }
                    else {
                        // The expected-name list is passed to UnknownNode for reporting only; the
                        // unexpected node itself is not stored.
                        this.UnknownNode((object)o, @":ReferencedFullTextIndexes, :Class, :MajorID, :MinorID, :Name, :Value");
                    }
                }
                else {
                    this.UnknownNode((object)o, @":ReferencedFullTextIndexes, :Class, :MajorID, :MinorID, :Name, :Value");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations19, ref readerCount19);
            }
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Builds a SysPermission with the same reading sequence and the same in-place
        /// ReferencedFullTextIndexes handling as the extended property reader. In place of Name and
        /// Value it reads GranteePrincipalID, PermissionName and State. Every scalar child is
        /// optional: a missing one leaves the constructor's default, and a repeated one is reported
        /// as unknown.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission Read79_SysPermission(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id66_SysPermission) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            if (isNull) return null;
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission o;
            o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_99_0_1 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.ReferencedFullTextIndexes;
            // There are seven flags, indexed by child position. As with extended properties, slot
            // 0 belongs to the repeatable list wrapper and is never set.
            bool[] paramsRead = new bool[7];
            while (this.Reader.MoveToNextAttribute()) {
                if (!base.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode((object)o);
                }
            }
            this.Reader.MoveToElement();
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations25 = 0;
            int readerCount25 = base.ReaderCount;
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Repeated wrappers append to the same list, and a nil or empty wrapper adds
                    // nothing, just as in Read13_SysExtendedProperty.
                    if (((object) this.Reader.LocalName == (object)this.id105_ReferencedFullTextIndexes) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        if (!ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_99_0_1_tmp = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)o.ReferencedFullTextIndexes;
                            if ((a_99_0_1_tmp == null) || this.Reader.IsEmptyElement) {
                                this.Reader.Skip();
                            }
                            else {
                            this.Reader.ReadStartElement();
                            this.Reader.MoveToContent();
                            int whileIterations26 = 0;
                            int readerCount26 = base.ReaderCount;
                            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None) {
                                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                    if (((object) this.Reader.LocalName == (object)this.id4_SysEntry) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                                        if ((a_99_0_1_tmp == null)) {
                                            this.Reader.Skip();
                                        }
                                        else {
                                        // Entries are appended in document order; the list is
                                        // never cleared before reading.
                                        a_99_0_1_tmp.Add(this.Read133_SysEntry(true, true));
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
                                this.CheckReaderCount(ref whileIterations26, ref readerCount26);
                            }
                            ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && ((object) this.Reader.LocalName == (object)this.id270_Class) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.Class = this.Read12_DatabaseObjectClass(this.Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && ((object) this.Reader.LocalName == (object)this.id271_MajorID) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.MajorID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && ((object) this.Reader.LocalName == (object)this.id272_MinorID) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        o.MinorID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && ((object) this.Reader.LocalName == (object)this.id273_GranteePrincipalID) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // GranteePrincipalID is parsed as a 32-bit integer, with the same overflow
                        // and format failures as MajorID and MinorID.
                        o.GranteePrincipalID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && ((object) this.Reader.LocalName == (object)this.id274_PermissionName) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // PermissionName is stored as the raw element text, with no check against
                        // known permission names.
                        o.PermissionName = this.Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && ((object) this.Reader.LocalName == (object)this.id275_State) && ((object) this.Reader.NamespaceURI == (object)this.id2_Item)) {
                        // State text is converted by Read78_DatabasePermissionState, which decides
                        // which values are accepted.
                        o.State = this.Read78_DatabasePermissionState(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else {
                        // Unexpected or repeated children are reported with the full list of names
                        // this type expects.
                        this.UnknownNode((object)o, @":ReferencedFullTextIndexes, :Class, :MajorID, :MinorID, :GranteePrincipalID, :PermissionName, :State");
                    }
                }
                else {
                    this.UnknownNode((object)o, @":ReferencedFullTextIndexes, :Class, :MajorID, :MinorID, :GranteePrincipalID, :PermissionName, :State");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations25, ref readerCount25);
            }
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// Reads the abstract SysAttachableProperty base. An xsi:type of SysPermission or
        /// SysExtendedProperty routes to that type's reader with checkType false, since the type is
        /// already known. No xsi:type, or the base type itself, ends in null for a nil element and
        /// otherwise in an exception.
        /// </summary>
        private Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty Read11_SysAttachableProperty(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // A missing xsi:type passes this test, so a plain element without a type attribute
            // reaches the abstract-type exception unless it is nil.
            if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id65_SysAttachableProperty) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id66_SysPermission) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                // The concrete reader is called with checkType false so that it does not read
                // xsi:type a second time.
                return this.Read79_SysPermission(isNullable, false);
            }
            else if (((object) ((System.Xml.XmlQualifiedName)(xsiType)).Name == (object)this.id67_SysExtendedProperty) && ((object) ((System.Xml.XmlQualifiedName)(xsiType)).Namespace == (object)this.id2_Item)) {
                return this.Read13_SysExtendedProperty(isNullable, false);
            }
            else
                throw this.CreateUnknownTypeException(((System.Xml.XmlQualifiedName)(xsiType)));
            }
            if (isNull) return null;
            // SysAttachableProperty cannot be created directly, so a non-nil element without a
            // concrete type always fails at this point.
            throw this.CreateAbstractTypeException(@"SysAttachableProperty", @"");
        }
    }
}

#pragma warning restore 1591
