/*
 * Reads one XML element whose declared type is object and turns it into a typed value chosen by
 * its xsi:type attribute. It hands off to the per-type ReadN readers of this same partial class.
 * Concrete schema types go to their own readers. Names beginning with ArrayOf, and a few other
 * list types, are read here as generic lists of child elements. Enumeration-style types are read
 * from the element's text, and any type name left unmatched goes to the base
 * XmlSerializationReader's primitive reader. Nil handling comes first. When checkType is false,
 * the element is consumed without interpreting its content and a bare object is returned. All
 * branches share the base class's Reader cursor, which must be on the element's start tag on
 * entry.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Xml;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads the element under the cursor. isNullable lets an xsi:nil element come back as
        /// null. checkType lets the xsi:type attribute choose the result type instead of producing
        /// a plain object. Callers that pass checkType false get a content-free object back,
        /// whatever the element holds.
        /// </summary>
        private object Read1_Object(bool isNullable, bool checkType) {
            // The attribute is read only when checkType is set; otherwise xsiType stays null and
            // control goes to the else branch near the end. It is read before ReadNull so that
            // both attributes are taken while the reader is still on the start tag.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // With isNullable false, nil is not checked here, so an xsi:nil element is dispatched
            // like any other. The list branches below call ReadNull again on their own.
            if (isNullable) isNull = this.ReadNull();
            if (checkType) {
            // A nil element ends the read at once, before any type dispatch. No child content is
            // looked at.
            if (isNull) {
                // For a nil element that also names a type, the base class's ReadTypedNull decides
                // the value. A nil with no xsi:type, such as <Value xsi:nil="true"/> read with
                // isNullable true, returns null.
                if (xsiType != null) return ReadTypedNull(xsiType);
                else return null;
            }
            // With no xsi:type, the element is treated as XML Schema anyType and handed to the
            // base class. Untyped elements therefore never reach the schema readers below.
            if (xsiType == null) return ReadTypedPrimitive(new System.Xml.XmlQualifiedName("anyType", "http://www.w3.org/2001/XMLSchema"));
            // Every test compares both the type name and its namespace by reference, not by
            // characters. A match needs the id field to hold the same string instance the reader
            // returns for that name. The first pair that matches returns; since every test is
            // exact on both strings, a type name can satisfy only the tests using that same
            // string. Every concrete branch passes checkType as false because the type is already
            // settled, and it passes isNullable through unchanged.
            if ((object) ((object)xsiType.Name) == (object)id221_SysColumnEncryptionKeyValue && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // The nil check above has already run when isNullable is true, so the reader
                // called here starts from a non-nil element in that case.
                return Read16_SysColumnEncryptionKeyValue(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id152_SysSecurityPredicate && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read143_SysSecurityPredicate(isNullable, false);
            }
            // Sending the container type name to its own reader lets a whole container appear
            // nested wherever an object-typed value is read.
            if ((object) ((object)xsiType.Name) == (object)id1_SchemaContainerData && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read136_SchemaContainerData(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id200_SysSubEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Like every branch in this run, the callee gets checkType false so it does not
                // read xsi:type a second time from the same start tag.
                return Read3_SysSubEntry(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id201_SysFullTextPropertyListEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read123_SysFullTextPropertyListEntry is also the per-item reader of the
                // SysFullTextPropertyListEntry list branch further down, where it is called with
                // checkType true.
                return Read123_SysFullTextPropertyListEntry(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id202_SysServiceContractMessageUsage && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read104_SysServiceContractMessageUsage also reads each item of the
                // SysServiceContractMessageUsage list branch below.
                return Read104_SysServiceContractMessageUsage(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id203_SysServiceContractUsage && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read102_SysServiceContractUsage is reused per item by the
                // ArrayOfSysServiceContractUsage branch below.
                return Read102_SysServiceContractUsage(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id204_SysEventNotificationEventType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read98_SysEventNotificationEventType is reused per item by the
                // SysEventNotificationEventType list branch below.
                return Read98_SysEventNotificationEventType(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id205_SysFullTextStopWord && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read88_SysFullTextStopWord is the item reader of the ArrayOfSysFullTextStopWord
                // branch below as well.
                return Read88_SysFullTextStopWord(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id206_SysPartitionSchemeDestination && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read84_SysPartitionSchemeDestination is also the item reader of the
                // SysPartitionSchemeDestination list branch below.
                return Read84_SysPartitionSchemeDestination(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id207_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read81_Item's result is cast to SysPartitionFunctionBoundaryValue where the list
                // branch below uses it per item. Here it is returned uncast as object.
                return Read81_Item(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id208_SysAssemblyReference && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read70_SysAssemblyReference is the item reader of the
                // ArrayOfSysAssemblyReference branch below as well.
                return Read70_SysAssemblyReference(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id209_SysIndexColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read67_SysIndexColumn is the item reader of the ArrayOfSysIndexColumn branch
                // below as well.
                return Read67_SysIndexColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id210_SysStatisticsColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read64_SysStatisticsColumn is the item reader of the ArrayOfSysStatisticsColumn
                // branch below as well.
                return Read64_SysStatisticsColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id211_SysDDLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read55_SysDDLTriggerEvent is the item reader of the ArrayOfSysDDLTriggerEvent
                // branch below as well.
                return Read55_SysDDLTriggerEvent(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id181_SysDMLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read52_SysDMLTriggerEvent is the item reader of the ArrayOfSysDMLTriggerEvent
                // branch below as well.
                return Read52_SysDMLTriggerEvent(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id212_SysAssemblyDDLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read49_SysAssemblyDDLTriggerEvent is the item reader of the
                // SysAssemblyDDLTriggerEvent list branch below as well.
                return Read49_SysAssemblyDDLTriggerEvent(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id176_SysAssemblyDMLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read46_SysAssemblyDMLTriggerEvent is the item reader of the
                // SysAssemblyDMLTriggerEvent list branch below as well.
                return Read46_SysAssemblyDMLTriggerEvent(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id183_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read41_Item's result is cast to SysAssemblyTableFunctionOrderColumn in the list
                // branch below. Here it is returned uncast as object.
                return Read41_Item(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id168_SysForeignKeyConstraintColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read31_SysForeignKeyConstraintColumn also reads each item of the
                // SysForeignKeyConstraintColumn list branch below.
                return Read31_SysForeignKeyConstraintColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id162_SysUniqueConstraintColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read27_SysUniqueConstraintColumn also reads each item of the
                // SysUniqueConstraintColumn list branch below.
                return Read27_SysUniqueConstraintColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id152_SysPrimaryKeyConstraintColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read23_SysPrimaryKeyConstraintColumn also reads each item of the
                // SysPrimaryKeyConstraintColumn list branch below.
                return Read23_SysPrimaryKeyConstraintColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id115_SysFullTextIndexColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read4_SysFullTextIndexColumn also reads each item of the
                // ArrayOfSysFullTextIndexColumn branch below.
                return Read4_SysFullTextIndexColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id4_SysEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read133_SysEntry also reads each item of the ArrayOfSysEntry branch below.
                // Because the match is exact, an xsi:type naming a more specific type such as
                // SysTable does not land here; it has its own branch.
                return Read133_SysEntry(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id14_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read132_Item(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id15_SysSystemProcedureParameter && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read131_SysSystemProcedureParameter(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id16_SysServerPrincipal && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read128_SysServerPrincipal(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id17_SysLinkedServer && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read127_SysLinkedServer(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id18_SysCollation && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // From here on each branch maps one more type name to its reader. The relative
                // order of these tests does not change which branch an element reaches, as long as
                // no two id fields hold the same string.
                return Read126_SysCollation(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id19_SysComment && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read125_SysComment(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id20_SysFullTextPropertyList && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read124_SysFullTextPropertyList(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id21_SysDatabaseProperty && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read121_SysDatabaseProperty(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id22_SysDatabaseEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read120_SysDatabaseEntry(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id23_SysExecutableColumnDependency && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read118_SysExecutableColumnDependency(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id24_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read117_Item(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id25_SysExecutableDependency && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read116_SysExecutableDependency(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id26_SysRoleMember && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read115_SysRoleMember(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id27_SysSchema && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read114_SysSchema(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id28_SysType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read113_SysType(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id29_SysFileGroup && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read112_SysFileGroup(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id30_SysParameter && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read111_SysParameter(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id31_SysColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read110_SysColumn(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id32_SysXMLSchemaCollection && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read109_SysXMLSchemaCollection(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id33_SysServiceContract && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read105_SysServiceContract(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id34_SysService && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read103_SysService(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id35_SysServiceMessageType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read101_SysServiceMessageType(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id36_SysEventNotification && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read99_SysEventNotification(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id37_SysSymmetricKey && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read95_SysSymmetricKey(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id38_SysCertificate && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read93_SysCertificate(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id39_SysAsymmetricKey && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read92_SysAsymmetricKey(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id40_SysFullTextStopList && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read89_SysFullTextStopList(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id41_SysDatabase && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // A SysDatabase element is handed to Read87_SysDatabase whole. Its child content
                // is read inside that method, not here.
                return Read87_SysDatabase(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id42_SysFullTextCatalog && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read86_SysFullTextCatalog(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id43_SysPartitionScheme && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read85_SysPartitionScheme(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id44_SysPartitionFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read82_SysPartitionFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id45_SysAssemblyType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read80_SysAssemblyType(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id46_SysPlanGuide && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read77_SysPlanGuide(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id47_SysRemoteServiceBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read75_SysRemoteServiceBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id48_SysRoute && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read74_SysRoute(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id49_SysBrokerPriority && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read73_SysBrokerPriority(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id50_SysAssemblyFile && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read72_SysAssemblyFile(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id51_SysAssembly && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read71_SysAssembly(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id52_SysBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read59_SysBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id53_SysTypeDefaultBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read119_SysTypeDefaultBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id54_SysColumnRuleBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read62_SysColumnRuleBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id55_SysColumnDefaultBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read61_SysColumnDefaultBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id56_SysTypeRuleBinding && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read60_SysTypeRuleBinding(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id57_SysDefinableEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Matching is exact on the name, so an element typed SysDefinableEntry reaches
                // Read54_SysDefinableEntry, while names such as SysDDLTrigger reach their own
                // branches.
                return Read54_SysDefinableEntry(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id58_SysDDLTrigger && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read56_SysDDLTrigger(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id59_SysAssemblyDDLTrigger && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read50_SysAssemblyDDLTrigger(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id60_SysIndexObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read14_SysIndexObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id61_SysSpatialIndex && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read108_SysSpatialIndex(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id62_SysIndex && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read68_SysIndex(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id63_SysStatistics && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read65_SysStatistics(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id64_SysXMLIndex && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read16_SysXMLIndex(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id65_SysAttachableProperty && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read11_SysAttachableProperty(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id66_SysPermission && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read79_SysPermission(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id67_SysExtendedProperty && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read13_SysExtendedProperty(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id68_SysObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Only the exact name SysObject reaches Read9_SysObject. Elements typed with more
                // specific names are sent to their own readers by the other tests.
                return Read9_SysObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id69_SysSequence && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read122_SysSequence(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id70_SysServiceQueue && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read63_SysServiceQueue(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id71_SysAggregateFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read38_SysAggregateFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id72_SysAssemblyProgrammableObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read34_SysAssemblyProgrammableObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id73_SysAssemblyTableFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read42_SysAssemblyTableFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id74_SysAssemblyScalarFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read40_SysAssemblyScalarFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id75_SysAssemblyStoredProcedure && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read35_SysAssemblyStoredProcedure(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id76_SysTableChildObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read21_SysTableChildObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id77_SysTableChildDefinableObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read51_SysTableChildDefinableObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id78_SysDMLTrigger && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read53_SysDMLTrigger(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id79_SysAssemblyDMLTrigger && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read47_SysAssemblyDMLTrigger(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id80_SysConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // As with SysObject, the exact name SysConstraint reaches Read22_SysConstraint,
                // while each specific constraint name below has its own branch.
                return Read22_SysConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id81_SysForeignKeyConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read32_SysForeignKeyConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id82_SysUniqueConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read28_SysUniqueConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id83_SysDefinableConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read25_SysDefinableConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id84_SysDefaultConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read29_SysDefaultConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id85_SysCheckConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read26_SysCheckConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id86_SysPrimaryKeyConstraint && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read24_SysPrimaryKeyConstraint(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id87_SysDefinableObject && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // The exact name SysDefinableObject reaches Read18_SysDefinableObject. The stored
                // procedure, function, view and similar names that follow are tested separately.
                return Read18_SysDefinableObject(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id88_SysUserSystemStoredProcedure && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read130_SysUserSystemStoredProcedure(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id89_SysSystemStoredProcedure && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read129_SysSystemStoredProcedure(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id90_SysTableFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read44_SysTableFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id91_SysInlineTableFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read43_SysInlineTableFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id92_SysScalarFunction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read39_SysScalarFunction(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id93_SysView && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read37_SysView(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id94_SysReplicationFilterProcedure && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read36_SysReplicationFilterProcedure(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id95_SysStoredProcedure && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read33_SysStoredProcedure(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id96_SysRule && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read20_SysRule(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id97_SysDefault && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read19_SysDefault(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id98_SysSynonym && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read17_SysSynonym(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id99_SysTable && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // Read10_SysTable receives the table element with the cursor still on its start
                // tag, so it can read the element's own attributes.
                return Read10_SysTable(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id100_SysDatabasePrincipal && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read6_SysDatabasePrincipal(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id101_SysDatabaseUser && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read58_SysDatabaseUser(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id102_SysApplicationRole && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read8_SysApplicationRole(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id103_SysDatabaseRole && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                return Read7_SysDatabaseRole(isNullable, false);
            }
            if ((object) ((object)xsiType.Name) == (object)id104_SysFullTextIndex && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // This is the last concrete-type branch. The remaining tests handle list types and
                // text-valued types, which are read inline rather than by a dedicated reader.
                return Read5_SysFullTextIndex(isNullable, false);
            }
            // An ArrayOfSysEntry element becomes a List<SysEntry> built right here, one item per
            // matching child element. The branch returns even when the list ends up empty.
            if ((object) ((object)xsiType.Name) == (object)id213_ArrayOfSysEntry && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                // The list starts as null so that a nil array comes back as null rather than as an
                // empty list.
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = null;
                // ReadNull is called here whatever isNullable is, so an xsi:nil array yields null
                // even when the caller did not allow nulls. With isNullable true, a nil element
                // already returned earlier.
                if (!ReadNull()) {
                    // The list is created once per array element, before any child is read.
                    if ((object)(a_0_0) == null) a_0_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_0_0;
            
                    // A self-closing array element is consumed by Skip and returns a list with
                    // Count 0. This keeps <x/> distinct from a nil array, which returns null.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        // ReadStartElement steps inside the array, and MoveToContent passes over
                        // whitespace, comments and processing instructions to the first child that
                        // matters.
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        // The iteration counter and the recorded reader count are handed to
                        // CheckReaderCount on each pass, so a pass that consumes no input can be
                        // detected rather than looping forever.
                        int whileIterations0 = 0;
                        int readerCount0 = ReaderCount;
                        // The loop stops at the array's own end tag, or at end of input where
                        // NodeType is None.
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Only children named SysEntry in the expected namespace become
                                // items. Each one is read with Read133_SysEntry(true, true), so
                                // here the item's nil marker and xsi:type are both checked, unlike
                                // the dispatch branch above. For
                                // <ArrayOfSysEntry><SysEntry/><Other/><SysEntry/></ArrayOfSysEntry>
                                // the list ends with Count 2, and Other goes to UnknownNode.
                                if ((object) ((object)Reader.LocalName) == (object)id4_SysEntry && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_0_0_0 == null) Reader.Skip();
                                    else a_0_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.SysEntry)Read133_SysEntry(true, true)));
                                }
                                else {
                                    // A child element with another name or namespace is not added.
                                    // It goes to UnknownNode with ":SysEntry" as the text naming
                                    // the expected element.
                                    UnknownNode(null, ":SysEntry");
                                }
                            }
                            else {
                                // Text and other non-element nodes between items take the same
                                // UnknownNode path, so they are not added to the list.
                                UnknownNode(null, ":SysEntry");
                            }
                            // Passes over whitespace and comments again before the loop test, so
                            // the test sees the next child or the end tag.
                            Reader.MoveToContent();
                            // Compares the reader's progress with the recorded count after each
                            // child, so a child that was not consumed is caught here.
                            CheckReaderCount(ref whileIterations0, ref readerCount0);
                        }
                        // Consumes the array's closing tag so the caller resumes at the node after
                        // it.
                        ReadEndElement();
                    }
                }
                // The result is null for a nil array, empty for a self-closing or child-less one,
                // and otherwise holds the items in document order.
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)a_0_0);
            }
            // This type is read from the element's text rather than from child elements. The text
            // is whitespace-trimmed and passed to Read2_Item.
            if ((object) ((object)xsiType.Name) == (object)id214_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            // ReadStartElement moves inside the element so that ReadString can collect its text
            // content.
            Reader.ReadStartElement();
            // CollapseWhitespace strips surrounding whitespace, so text written on its own
            // indented line reaches Read2_Item without the line breaks. Nil is not rechecked on
            // this path.
            object e_0_0 = ((object)Read2_Item(CollapseWhitespace(Reader.ReadString())));
            // Consumes the end tag so the cursor is past this element when the value is returned.
            ReadEndElement();
                return e_0_0;
            }
            // An ArrayOfSysFullTextIndexColumn element becomes a List<SysFullTextIndexColumn>. It
            // follows the same null, empty and item rules as the SysEntry list above.
            if ((object) ((object)xsiType.Name) == (object)id215_ArrayOfSysFullTextIndexColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> g_0_0 = null;
                // Nil is tested even when isNullable is false; a nil array returns the still-null
                // list.
                if (!ReadNull()) {
                    if ((object)(g_0_0) == null) g_0_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> g_0_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>)g_0_0;
            
                    // <ArrayOfSysFullTextIndexColumn/> yields an empty list, not null.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        // These loop counters are local to this branch, so each list read starts
                        // its progress tracking from zero.
                        int whileIterations1 = 0;
                        int readerCount1 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read with
                                // Read4_SysFullTextIndexColumn(true, true), with nil and xsi:type
                                // checked per item. Two matching children give Count 2.
                                if ((object) ((object)Reader.LocalName) == (object)id115_SysFullTextIndexColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (g_0_0_0 == null) Reader.Skip();
                                    else g_0_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)Read4_SysFullTextIndexColumn(true, true)));
                                }
                                else {
                                    // A child element that is not a SysFullTextIndexColumn in the
                                    // expected namespace is passed to UnknownNode and left out of
                                    // the list.
                                    UnknownNode(null, ":SysFullTextIndexColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysFullTextIndexColumn");
                            }
                            Reader.MoveToContent();
                            // Tracks reader progress so a child that consumes nothing is caught
                            // rather than looping.
                            CheckReaderCount(ref whileIterations1, ref readerCount1);
                        }
                        // Consumes the closing tag of the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>)g_0_0);
            }
            // A DatabaseObjectClass value is carried as element text. Read12_DatabaseObjectClass
            // converts the trimmed text, and the result is boxed as object.
            if ((object) ((object)xsiType.Name) == (object)id216_DatabaseObjectClass && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Surrounding whitespace is stripped before conversion, so indented text and the bare
            // name read the same.
            object e_1_0 = ((object)Read12_DatabaseObjectClass(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_1_0;
            }
            // An XMLIndexSecondaryType value is read from the trimmed element text through
            // Read15_XMLIndexSecondaryType.
            if ((object) ((object)xsiType.Name) == (object)id217_XMLIndexSecondaryType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // The branch does not test nil; a nil element only avoids this path when isNullable is
            // true, because it then returned earlier.
            object e_2_0 = ((object)Read15_XMLIndexSecondaryType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_2_0;
            }
            // This name maps to a List<SysPrimaryKeyConstraintColumn>, read from child elements
            // with the same rules as the other list branches.
            if ((object) ((object)xsiType.Name) == (object)id218_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> a_1_0 = null;
                // A nil element returns null here even if the caller passed isNullable false.
                if (!ReadNull()) {
                    if ((object)(a_1_0) == null) a_1_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> a_1_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>)a_1_0;
            
                    // An empty element returns a list with Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations2 = 0;
                        int readerCount2 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Matching children are read by
                                // Read23_SysPrimaryKeyConstraintColumn with both flags true. For
                                // three key-column children and one unrelated element, the list
                                // ends with Count 3.
                                if ((object) ((object)Reader.LocalName) == (object)id152_SysPrimaryKeyConstraintColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_1_0_0 == null) Reader.Skip();
                                    else a_1_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn)Read23_SysPrimaryKeyConstraintColumn(true, true)));
                                }
                                else {
                                    // Unrecognized children are reported with
                                    // ":SysPrimaryKeyConstraintColumn" as the expected name and
                                    // are not added.
                                    UnknownNode(null, ":SysPrimaryKeyConstraintColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysPrimaryKeyConstraintColumn");
                            }
                            Reader.MoveToContent();
                            // Progress check for this list's loop; it fires only when a pass
                            // leaves the reader where it was.
                            CheckReaderCount(ref whileIterations2, ref readerCount2);
                        }
                        // Closing tag consumed; the caller continues after the array element.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>)a_1_0);
            }
            // This name maps to a List<SysUniqueConstraintColumn>, built from matching child
            // elements.
            if ((object) ((object)xsiType.Name) == (object)id219_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> a_2_0 = null;
                // Nil is checked independently of isNullable; a nil array comes back as null.
                if (!ReadNull()) {
                    if ((object)(a_2_0) == null) a_2_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> a_2_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>)a_2_0;
            
                    // A self-closing element yields an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations3 = 0;
                        int readerCount3 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child goes through
                                // Read27_SysUniqueConstraintColumn(true, true), so per-item nil
                                // and xsi:type are read by that method.
                                if ((object) ((object)Reader.LocalName) == (object)id162_SysUniqueConstraintColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_2_0_0 == null) Reader.Skip();
                                    else a_2_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn)Read27_SysUniqueConstraintColumn(true, true)));
                                }
                                else {
                                    // Children with another name or namespace go to UnknownNode
                                    // with ":SysUniqueConstraintColumn" and are dropped from the
                                    // result.
                                    UnknownNode(null, ":SysUniqueConstraintColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysUniqueConstraintColumn");
                            }
                            Reader.MoveToContent();
                            // Guards this loop against a pass that consumes nothing.
                            CheckReaderCount(ref whileIterations3, ref readerCount3);
                        }
                        // Ends the array element so the cursor sits after it.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>)a_2_0);
            }
            // A ForeignKeyReferentialAction value is read as trimmed text and converted by
            // Read30_ForeignKeyReferentialAction.
            if ((object) ((object)xsiType.Name) == (object)id220_ForeignKeyReferentialAction && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // The value comes from the whole text content of the element, with leading and
            // trailing whitespace removed first.
            object e_3_0 = ((object)Read30_ForeignKeyReferentialAction(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_3_0;
            }
            // This name maps to a List<SysForeignKeyConstraintColumn> read from child elements.
            if ((object) ((object)xsiType.Name) == (object)id221_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> a_4_0 = null;
                // A nil array returns null; the list is created only past this test.
                if (!ReadNull()) {
                    if ((object)(a_4_0) == null) a_4_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> a_4_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>)a_4_0;
            
                    // An empty element yields Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations4 = 0;
                        int readerCount4 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Matching children are read by
                                // Read31_SysForeignKeyConstraintColumn with nil and type checks
                                // on. Items are appended in document order.
                                if ((object) ((object)Reader.LocalName) == (object)id168_SysForeignKeyConstraintColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_4_0_0 == null) Reader.Skip();
                                    else a_4_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn)Read31_SysForeignKeyConstraintColumn(true, true)));
                                }
                                else {
                                    // Other elements are handed to UnknownNode with
                                    // ":SysForeignKeyConstraintColumn" and are not added.
                                    UnknownNode(null, ":SysForeignKeyConstraintColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysForeignKeyConstraintColumn");
                            }
                            Reader.MoveToContent();
                            // Detects a loop pass that leaves the reader where it was.
                            CheckReaderCount(ref whileIterations4, ref readerCount4);
                        }
                        // Consumes the array's end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>)a_4_0);
            }
            // This name maps to a List<SysAssemblyTableFunctionOrderColumn>. Its items come from
            // Read41_Item, whose result is cast to that element type.
            if ((object) ((object)xsiType.Name) == (object)id222_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn> a_6_0 = null;
                // Nil is honoured here even when isNullable is false.
                if (!ReadNull()) {
                    if ((object)(a_6_0) == null) a_6_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn> a_6_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>)a_6_0;
            
                    // A self-closing element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations5 = 0;
                        int readerCount5 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Children are matched on id183_Item and the expected namespace,
                                // and each is read with Read41_Item(true, true) before the cast.
                                // Two matching children give Count 2.
                                if ((object) ((object)Reader.LocalName) == (object)id183_Item && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_6_0_0 == null) Reader.Skip();
                                    else a_6_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn)Read41_Item(true, true)));
                                }
                                else {
                                    // Non-matching elements are reported with
                                    // ":SysAssemblyTableFunctionOrderColumn" as the expected name.
                                    UnknownNode(null, ":SysAssemblyTableFunctionOrderColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysAssemblyTableFunctionOrderColumn");
                            }
                            Reader.MoveToContent();
                            // Progress check keeping the loop from spinning on input it does not
                            // consume.
                            CheckReaderCount(ref whileIterations5, ref readerCount5);
                        }
                        // Closing tag consumed before the list is returned.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>)a_6_0);
            }
            // A DMLTriggerEvent value is read from trimmed element text via Read45_DMLTriggerEvent
            // and boxed.
            if ((object) ((object)xsiType.Name) == (object)id223_DMLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Only the text content counts. It is trimmed before conversion, so a value surrounded
            // by indentation converts as the bare name.
            object e_4_0 = ((object)Read45_DMLTriggerEvent(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_4_0;
            }
            // This name maps to a List<SysAssemblyDMLTriggerEvent>, built from child elements.
            if ((object) ((object)xsiType.Name) == (object)id224_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> a_7_0 = null;
                // A nil array returns null regardless of isNullable.
                if (!ReadNull()) {
                    if ((object)(a_7_0) == null) a_7_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> a_7_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>)a_7_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations6 = 0;
                        int readerCount6 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read by
                                // Read46_SysAssemblyDMLTriggerEvent(true, true), the same reader
                                // the single-object dispatch uses, but here with type checking on.
                                if ((object) ((object)Reader.LocalName) == (object)id176_SysAssemblyDMLTriggerEvent && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_7_0_0 == null) Reader.Skip();
                                    else a_7_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent)Read46_SysAssemblyDMLTriggerEvent(true, true)));
                                }
                                else {
                                    // Other elements are passed to UnknownNode and excluded.
                                    UnknownNode(null, ":SysAssemblyDMLTriggerEvent");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysAssemblyDMLTriggerEvent");
                            }
                            Reader.MoveToContent();
                            // Loop progress check for this list.
                            CheckReaderCount(ref whileIterations6, ref readerCount6);
                        }
                        // Consumes the end tag of the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>)a_7_0);
            }
            // A DDLTriggerEvent value is read as trimmed text through Read48_DDLTriggerEvent.
            if ((object) ((object)xsiType.Name) == (object)id225_DDLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // ReadString gathers the text content and CollapseWhitespace trims it before
            // conversion.
            object e_5_0 = ((object)Read48_DDLTriggerEvent(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_5_0;
            }
            // This name maps to a List<SysAssemblyDDLTriggerEvent> read from child elements.
            if ((object) ((object)xsiType.Name) == (object)id226_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> a_8_0 = null;
                // Nil yields null even when the caller disallowed nulls.
                if (!ReadNull()) {
                    if ((object)(a_8_0) == null) a_8_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> a_8_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)a_8_0;
            
                    // An empty element yields an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations7 = 0;
                        int readerCount7 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Matching children are read by
                                // Read49_SysAssemblyDDLTriggerEvent(true, true) and appended in
                                // order.
                                if ((object) ((object)Reader.LocalName) == (object)id212_SysAssemblyDDLTriggerEvent && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_8_0_0 == null) Reader.Skip();
                                    else a_8_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)Read49_SysAssemblyDDLTriggerEvent(true, true)));
                                }
                                else {
                                    // Unrecognized elements go to UnknownNode with
                                    // ":SysAssemblyDDLTriggerEvent".
                                    UnknownNode(null, ":SysAssemblyDDLTriggerEvent");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysAssemblyDDLTriggerEvent");
                            }
                            Reader.MoveToContent();
                            // Catches a pass that made no progress.
                            CheckReaderCount(ref whileIterations7, ref readerCount7);
                        }
                        // Closes the array element.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)a_8_0);
            }
            // ArrayOfSysDMLTriggerEvent maps to a List<SysDMLTriggerEvent> filled from child
            // elements.
            if ((object) ((object)xsiType.Name) == (object)id227_ArrayOfSysDMLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent> a_9_0 = null;
                // A nil array returns null here.
                if (!ReadNull()) {
                    if ((object)(a_9_0) == null) a_9_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent> a_9_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent>)a_9_0;
            
                    // <ArrayOfSysDMLTriggerEvent/> returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations8 = 0;
                        int readerCount8 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each SysDMLTriggerEvent child is read by
                                // Read52_SysDMLTriggerEvent with nil and xsi:type checks on. Four
                                // such children give Count 4.
                                if ((object) ((object)Reader.LocalName) == (object)id181_SysDMLTriggerEvent && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_9_0_0 == null) Reader.Skip();
                                    else a_9_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent)Read52_SysDMLTriggerEvent(true, true)));
                                }
                                else {
                                    // Other elements are handed to UnknownNode and not added.
                                    UnknownNode(null, ":SysDMLTriggerEvent");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysDMLTriggerEvent");
                            }
                            Reader.MoveToContent();
                            // Progress check for this loop.
                            CheckReaderCount(ref whileIterations8, ref readerCount8);
                        }
                        // Consumes the closing tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent>)a_9_0);
            }
            // ArrayOfSysDDLTriggerEvent maps to a List<SysDDLTriggerEvent> filled from child
            // elements.
            if ((object) ((object)xsiType.Name) == (object)id228_ArrayOfSysDDLTriggerEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent> a_10_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_10_0) == null) a_10_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent> a_10_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>)a_10_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations9 = 0;
                        int readerCount9 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Matching children are read by Read55_SysDDLTriggerEvent(true,
                                // true).
                                if ((object) ((object)Reader.LocalName) == (object)id211_SysDDLTriggerEvent && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_10_0_0 == null) Reader.Skip();
                                    else a_10_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)Read55_SysDDLTriggerEvent(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode with ":SysDDLTriggerEvent"
                                    // and are dropped.
                                    UnknownNode(null, ":SysDDLTriggerEvent");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysDDLTriggerEvent");
                            }
                            Reader.MoveToContent();
                            // Guards the loop against a pass that consumes nothing.
                            CheckReaderCount(ref whileIterations9, ref readerCount9);
                        }
                        // Consumes the end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>)a_10_0);
            }
            // A DatabasePrincipalType value comes from the trimmed element text via
            // Read57_DatabasePrincipalType.
            if ((object) ((object)xsiType.Name) == (object)id229_DatabasePrincipalType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_6_0 = ((object)Read57_DatabasePrincipalType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_6_0;
            }
            // ArrayOfSysStatisticsColumn maps to a List<SysStatisticsColumn>.
            if ((object) ((object)xsiType.Name) == (object)id230_ArrayOfSysStatisticsColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> a_12_0 = null;
                // A nil array returns null, even with isNullable false.
                if (!ReadNull()) {
                    if ((object)(a_12_0) == null) a_12_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> a_12_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>)a_12_0;
            
                    // A self-closing element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations10 = 0;
                        int readerCount10 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each SysStatisticsColumn child is read by
                                // Read64_SysStatisticsColumn(true, true) and appended in document
                                // order.
                                if ((object) ((object)Reader.LocalName) == (object)id210_SysStatisticsColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_12_0_0 == null) Reader.Skip();
                                    else a_12_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)Read64_SysStatisticsColumn(true, true)));
                                }
                                else {
                                    // Non-matching elements are reported and skipped from the
                                    // result.
                                    UnknownNode(null, ":SysStatisticsColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysStatisticsColumn");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations10, ref readerCount10);
                        }
                        // Closes the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>)a_12_0);
            }
            // A DataCompression value is read from trimmed text by Read66_DataCompression.
            if ((object) ((object)xsiType.Name) == (object)id231_DataCompression && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // The text is trimmed first, so indented content converts the same as unindented
            // content.
            object e_7_0 = ((object)Read66_DataCompression(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_7_0;
            }
            // ArrayOfSysIndexColumn maps to a List<SysIndexColumn> filled from child elements.
            if ((object) ((object)xsiType.Name) == (object)id232_ArrayOfSysIndexColumn && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> a_14_0 = null;
                // Nil returns null here.
                if (!ReadNull()) {
                    if ((object)(a_14_0) == null) a_14_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> a_14_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>)a_14_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations11 = 0;
                        int readerCount11 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Matching children are read by Read67_SysIndexColumn(true, true).
                                // An index element with two key columns and a comment between them
                                // gives Count 2, since MoveToContent passes over the comment.
                                if ((object) ((object)Reader.LocalName) == (object)id209_SysIndexColumn && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_14_0_0 == null) Reader.Skip();
                                    else a_14_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)Read67_SysIndexColumn(true, true)));
                                }
                                else {
                                    // Unrecognized elements go to UnknownNode with
                                    // ":SysIndexColumn".
                                    UnknownNode(null, ":SysIndexColumn");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysIndexColumn");
                            }
                            Reader.MoveToContent();
                            // Progress check for this loop.
                            CheckReaderCount(ref whileIterations11, ref readerCount11);
                        }
                        // Consumes the end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>)a_14_0);
            }
            // An AssemblyPermissionSet value is read from trimmed text by
            // Read69_AssemblyPermissionSet.
            if ((object) ((object)xsiType.Name) == (object)id233_AssemblyPermissionSet && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Text content is trimmed before it is converted.
            object e_8_0 = ((object)Read69_AssemblyPermissionSet(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_8_0;
            }
            // ArrayOfSysAssemblyReference maps to a List<SysAssemblyReference>.
            if ((object) ((object)xsiType.Name) == (object)id234_ArrayOfSysAssemblyReference && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> a_16_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_16_0) == null) a_16_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> a_16_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>)a_16_0;
            
                    // An empty element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations12 = 0;
                        int readerCount12 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each SysAssemblyReference child is read by
                                // Read70_SysAssemblyReference(true, true).
                                if ((object) ((object)Reader.LocalName) == (object)id208_SysAssemblyReference && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_16_0_0 == null) Reader.Skip();
                                    else a_16_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)Read70_SysAssemblyReference(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode and are not added.
                                    UnknownNode(null, ":SysAssemblyReference");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysAssemblyReference");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations12, ref readerCount12);
                        }
                        // Closes the array element.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>)a_16_0);
            }
            // A PlanGuideScopeType value is read from trimmed text by Read76_PlanGuideScopeType.
            if ((object) ((object)xsiType.Name) == (object)id235_PlanGuideScopeType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // ReadString takes the text content, and CollapseWhitespace trims it before
            // conversion.
            object e_9_0 = ((object)Read76_PlanGuideScopeType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_9_0;
            }
            // A DatabasePermissionState value is read from trimmed text by
            // Read78_DatabasePermissionState.
            if ((object) ((object)xsiType.Name) == (object)id236_DatabasePermissionState && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // As with the other text-valued types, nil is not rechecked inside this branch.
            object e_10_0 = ((object)Read78_DatabasePermissionState(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_10_0;
            }
            // This name maps to a List<SysPartitionFunctionBoundaryValue>, whose items come from
            // Read81_Item cast to that type.
            if ((object) ((object)xsiType.Name) == (object)id237_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue> a_18_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_18_0) == null) a_18_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue> a_18_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>)a_18_0;
            
                    // An empty element yields Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations13 = 0;
                        int readerCount13 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Children matching id207_Item in the expected namespace are read
                                // by Read81_Item(true, true). Three boundary children give a list
                                // of Count 3 in document order.
                                if ((object) ((object)Reader.LocalName) == (object)id207_Item && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_18_0_0 == null) Reader.Skip();
                                    else a_18_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)Read81_Item(true, true)));
                                }
                                else {
                                    // Other elements are handed to UnknownNode with
                                    // ":SysPartitionFunctionBoundaryValue".
                                    UnknownNode(null, ":SysPartitionFunctionBoundaryValue");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysPartitionFunctionBoundaryValue");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations13, ref readerCount13);
                        }
                        // Consumes the closing tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>)a_18_0);
            }
            // A DataSpaceType value is read from trimmed text by Read83_DataSpaceType.
            if ((object) ((object)xsiType.Name) == (object)id238_DataSpaceType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Surrounding whitespace is removed before conversion.
            object e_11_0 = ((object)Read83_DataSpaceType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_11_0;
            }
            // This name maps to a List<SysPartitionSchemeDestination> built from child elements.
            if ((object) ((object)xsiType.Name) == (object)id239_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination> a_20_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_20_0) == null) a_20_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination> a_20_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>)a_20_0;
            
                    // An empty element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations14 = 0;
                        int readerCount14 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read by
                                // Read84_SysPartitionSchemeDestination(true, true).
                                if ((object) ((object)Reader.LocalName) == (object)id206_SysPartitionSchemeDestination && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_20_0_0 == null) Reader.Skip();
                                    else a_20_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)Read84_SysPartitionSchemeDestination(true, true)));
                                }
                                else {
                                    // Non-matching elements go to UnknownNode and are excluded.
                                    UnknownNode(null, ":SysPartitionSchemeDestination");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysPartitionSchemeDestination");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations14, ref readerCount14);
                        }
                        // Closes the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>)a_20_0);
            }
            // ArrayOfSysFullTextStopWord maps to a List<SysFullTextStopWord>.
            if ((object) ((object)xsiType.Name) == (object)id240_ArrayOfSysFullTextStopWord && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord> a_22_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_22_0) == null) a_22_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord> a_22_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>)a_22_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations15 = 0;
                        int readerCount15 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each SysFullTextStopWord child is read by
                                // Read88_SysFullTextStopWord(true, true). A duplicate child is
                                // added again, so five matching children give Count 5 whatever
                                // they contain.
                                if ((object) ((object)Reader.LocalName) == (object)id205_SysFullTextStopWord && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_22_0_0 == null) Reader.Skip();
                                    else a_22_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)Read88_SysFullTextStopWord(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode with
                                    // ":SysFullTextStopWord".
                                    UnknownNode(null, ":SysFullTextStopWord");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysFullTextStopWord");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations15, ref readerCount15);
                        }
                        // Consumes the end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>)a_22_0);
            }
            // A PrivateKeyEncryptionType value is read from trimmed text by
            // Read90_PrivateKeyEncryptionType.
            if ((object) ((object)xsiType.Name) == (object)id241_PrivateKeyEncryptionType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // The trimmed text is the only input to the conversion; attributes other than xsi:type
            // are not read in this branch.
            object e_12_0 = ((object)Read90_PrivateKeyEncryptionType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_12_0;
            }
            // An AsymmetricKeyAlgorithm value is read from trimmed text by
            // Read91_AsymmetricKeyAlgorithm.
            if ((object) ((object)xsiType.Name) == (object)id242_AsymmetricKeyAlgorithm && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped first.
            object e_13_0 = ((object)Read91_AsymmetricKeyAlgorithm(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_13_0;
            }
            // A SymmetricKeyAlgorithm value is read from trimmed text by
            // Read94_SymmetricKeyAlgorithm.
            if ((object) ((object)xsiType.Name) == (object)id243_SymmetricKeyAlgorithm && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped first.
            object e_14_0 = ((object)Read94_SymmetricKeyAlgorithm(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_14_0;
            }
            // An EventNotificationClass value is read from trimmed text by
            // Read96_EventNotificationClass.
            if ((object) ((object)xsiType.Name) == (object)id244_EventNotificationClass && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped first.
            object e_15_0 = ((object)Read96_EventNotificationClass(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_15_0;
            }
            // An EventNotificationEvent value is read from trimmed text by
            // Read97_EventNotificationEvent.
            if ((object) ((object)xsiType.Name) == (object)id245_EventNotificationEvent && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped first.
            object e_16_0 = ((object)Read97_EventNotificationEvent(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_16_0;
            }
            // This name maps to a List<SysEventNotificationEventType> built from child elements.
            if ((object) ((object)xsiType.Name) == (object)id246_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> a_24_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_24_0) == null) a_24_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> a_24_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)a_24_0;
            
                    // An empty element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations16 = 0;
                        int readerCount16 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read by
                                // Read98_SysEventNotificationEventType(true, true).
                                if ((object) ((object)Reader.LocalName) == (object)id204_SysEventNotificationEventType && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_24_0_0 == null) Reader.Skip();
                                    else a_24_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType)Read98_SysEventNotificationEventType(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode and are left out.
                                    UnknownNode(null, ":SysEventNotificationEventType");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysEventNotificationEventType");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations16, ref readerCount16);
                        }
                        // Closes the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)a_24_0);
            }
            // A ServiceMessageTypeValidation value is read from trimmed text by
            // Read100_ServiceMessageTypeValidation.
            if ((object) ((object)xsiType.Name) == (object)id247_ServiceMessageTypeValidation && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_17_0 = ((object)Read100_ServiceMessageTypeValidation(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_17_0;
            }
            // ArrayOfSysServiceContractUsage maps to a List<SysServiceContractUsage>.
            if ((object) ((object)xsiType.Name) == (object)id248_ArrayOfSysServiceContractUsage && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> a_26_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_26_0) == null) a_26_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> a_26_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)a_26_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations17 = 0;
                        int readerCount17 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each SysServiceContractUsage child is read by
                                // Read102_SysServiceContractUsage(true, true).
                                if ((object) ((object)Reader.LocalName) == (object)id203_SysServiceContractUsage && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_26_0_0 == null) Reader.Skip();
                                    else a_26_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage)Read102_SysServiceContractUsage(true, true)));
                                }
                                else {
                                    // Non-matching elements go to UnknownNode with
                                    // ":SysServiceContractUsage".
                                    UnknownNode(null, ":SysServiceContractUsage");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysServiceContractUsage");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations17, ref readerCount17);
                        }
                        // Consumes the end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)a_26_0);
            }
            // This name maps to a List<SysServiceContractMessageUsage> built from child elements.
            if ((object) ((object)xsiType.Name) == (object)id249_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> a_27_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_27_0) == null) a_27_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> a_27_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)a_27_0;
            
                    // An empty element returns an empty list.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations18 = 0;
                        int readerCount18 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read by
                                // Read104_SysServiceContractMessageUsage(true, true) and appended
                                // in order.
                                if ((object) ((object)Reader.LocalName) == (object)id202_SysServiceContractMessageUsage && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_27_0_0 == null) Reader.Skip();
                                    else a_27_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage)Read104_SysServiceContractMessageUsage(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode and are not added.
                                    UnknownNode(null, ":SysServiceContractMessageUsage");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysServiceContractMessageUsage");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations18, ref readerCount18);
                        }
                        // Closes the array.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)a_27_0);
            }
            // A SpatialIndexCoordinateType value is read from trimmed text by
            // Read106_SpatialIndexCoordinateType.
            if ((object) ((object)xsiType.Name) == (object)id250_SpatialIndexCoordinateType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_18_0 = ((object)Read106_SpatialIndexCoordinateType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_18_0;
            }
            // A SpatialIndexGridDensity value is read from trimmed text by
            // Read107_SpatialIndexGridDensity.
            if ((object) ((object)xsiType.Name) == (object)id251_SpatialIndexGridDensity && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_19_0 = ((object)Read107_SpatialIndexGridDensity(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_19_0;
            }
            // This name maps to a List<SysFullTextPropertyListEntry> built from child elements.
            if ((object) ((object)xsiType.Name) == (object)id252_Item && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> a_30_0 = null;
                // A nil array returns null.
                if (!ReadNull()) {
                    if ((object)(a_30_0) == null) a_30_0 = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>();
                    System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> a_30_0_0 = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)a_30_0;
            
                    // An empty element returns Count 0.
                    if (Reader.IsEmptyElement) { Reader.Skip();
                    } else {
                        Reader.ReadStartElement();
                        Reader.MoveToContent();
                        int whileIterations19 = 0;
                        int readerCount19 = ReaderCount;
                        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                // Each matching child is read by
                                // Read123_SysFullTextPropertyListEntry(true, true).
                                if ((object) ((object)Reader.LocalName) == (object)id201_SysFullTextPropertyListEntry && (object) ((object)Reader.NamespaceURI) == (object)id2_Item) {
                                    if (a_30_0_0 == null) Reader.Skip();
                                    else a_30_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry)Read123_SysFullTextPropertyListEntry(true, true)));
                                }
                                else {
                                    // Other elements go to UnknownNode with
                                    // ":SysFullTextPropertyListEntry".
                                    UnknownNode(null, ":SysFullTextPropertyListEntry");
                                }
                            }
                            else {
                                UnknownNode(null, ":SysFullTextPropertyListEntry");
                            }
                            Reader.MoveToContent();
                            // Loop progress check.
                            CheckReaderCount(ref whileIterations19, ref readerCount19);
                        }
                        // Consumes the end tag.
                        ReadEndElement();
                    }
                }
                return ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)a_30_0);
            }
            // A DatabaseServerType value is read from trimmed text by Read134_DatabaseServerType.
            if ((object) ((object)xsiType.Name) == (object)id253_DatabaseServerType && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_20_0 = ((object)Read134_DatabaseServerType(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_20_0;
            }
            // A DatabaseServerVersion value is read from trimmed text by
            // Read135_DatabaseServerVersion.
            if ((object) ((object)xsiType.Name) == (object)id254_DatabaseServerVersion && (object) ((object)xsiType.Namespace) == (object)id2_Item) {
            Reader.ReadStartElement();
            // Whitespace around the text is stripped before conversion.
            object e_21_0 = ((object)Read135_DatabaseServerVersion(CollapseWhitespace(Reader.ReadString())));
            ReadEndElement();
                return e_21_0;
            }
            // Any xsi:type that matched none of the tests above, including XML Schema built-in
            // names, is handed with that name to the base class's ReadTypedPrimitive. No schema
            // reader in this class sees it.
            return ReadTypedPrimitive(xsiType);
            }
            else {
            // With checkType false, only the nil result ends the read early. A nil element gives
            // null here only when isNullable was true, because isNull stays false otherwise.
            if (isNull) return null;
            }
            // The value returned on this path is a bare object. Nothing from the element's
            // attributes or children is stored in it.
            object o = new object();
            bool[] paramsRead = new bool[0];
            // Every attribute on the start tag is visited. Namespace declarations are passed over
            // because they only bind prefixes; any other attribute, xsi:type included, goes to
            // UnknownNode with o as the target.
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(o);
                }
            }
            // Moves the cursor back from the last attribute to the element itself, so that
            // IsEmptyElement and ReadStartElement act on the element and not on an attribute.
            Reader.MoveToElement();
            // A self-closing element has no content to walk. Skip consumes it and the bare object
            // is returned.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            // Steps inside the element and past any leading whitespace or comments.
            Reader.ReadStartElement();
            Reader.MoveToContent();
            // Progress tracking for the loop below, with the same purpose as in the list branches.
            int whileIterations20 = 0;
            int readerCount20 = ReaderCount;
            // Every child node is reported rather than read, because a plain object has no members
            // to fill. The loop stops at this element's end tag or at end of input.
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Child elements go to UnknownNode with an empty expected-name text, since no
                    // child element is expected here.
                    UnknownNode(o, "");
                }
                else {
                    // Text and other non-element children take the same path.
                    UnknownNode(o, "");
                }
                // Passes over whitespace and comments before the next loop test.
                Reader.MoveToContent();
                // Checks that the pass consumed input, so content that UnknownNode leaves in place
                // is caught rather than looping.
                CheckReaderCount(ref whileIterations20, ref readerCount20);
            }
            // Consumes the element's end tag, leaving the cursor after it for the caller.
            ReadEndElement();
            // Returns the bare object, the same result as for the self-closing case above.
            return o;
        }
    }
}
