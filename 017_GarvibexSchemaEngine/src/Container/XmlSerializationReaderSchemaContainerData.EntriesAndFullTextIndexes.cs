/*
 * Turns XML elements into schema-element objects, working on the shared Reader that
 * XmlSerializationReader supplies. Read133_SysEntry looks at an element's xsi:type and hands the
 * element to the reader for the matching concrete class, because SysEntry itself is never built
 * here. Read5_SysFullTextIndex reads a full-text index child by child: each scalar field is filled
 * at most once, and two nested lists are appended to. For list entries it calls Read133_SysEntry
 * (referenced indexes) and Read4_SysFullTextIndexColumn (columns), and it uses Read2_Item to turn
 * change-tracking text into its enum. Each element reader starts on its element and, when it
 * builds an object, leaves the reader just past that element's end tag, so callers can go on with
 * the next sibling.
 */
namespace Garvibex.SchemaEngine.Container {
    
    
    /// <summary>
    ///Provides an XML deserializer for the application classes.
    ///</summary>
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        /// <summary>
        ///Read method for the SysEntry XmlElement.
        ///</summary>
        private Garvibex.SchemaEngine.SchemaElements.SysEntry Read133_SysEntry(bool isNullable, bool checkType) {
            // Picks the concrete reader for the element. The xsi:type is fetched only when
            // checkType is true. With checkType false there is no dispatch, and unless the element
            // is nil the method ends in the abstract-type exception. Callers that want an object
            // therefore pass true, as Read5_SysFullTextIndex does for each referenced entry.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            // isNull stays false when isNullable is false, so an element carrying xsi:nil is then
            // not treated as null; it goes on to dispatch or to the abstract-type exception.
            bool isNull = false;
            if (isNullable) {
                // ReadNull looks for xsi:nil="true" on the current element. When it finds it, it
                // consumes the whole element, so the null return below leaves the reader
                // positioned after it.
                isNull = this.ReadNull();
            }
            // All dispatch happens inside this block, so with checkType false the method drops
            // straight to the null check.
            if (checkType) {
                // An element with no xsi:type, or one naming SysEntry itself in the id2_Item
                // namespace, takes this empty branch and goes on to the null check. Because
                // SysEntry is not built here, such an element only yields a result when it is nil.
                // These tests compare strings by value, unlike the reference comparisons used in
                // the child-element loops further down.
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id4_SysEntry) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    // Each test pairs a type name with the id2_Item namespace. Tests run top to
                    // bottom and the first match returns at once. For example, xsi:type="SysTable"
                    // in that namespace fails every earlier test and returns
                    // Read10_SysTable(isNullable, false). A name that matches no test reaches the
                    // unknown-type exception at the end.
                    if (((xsiType.Name == this.id14_Item) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        // Every branch passes checkType false because the type has already been
                        // matched here; isNullable is passed through unchanged, so nil handling
                        // stays with the callee.
                        return this.Read132_Item(isNullable, false);
                    }
                    if (((xsiType.Name == this.id14_SysColumnEncryptionKey) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read148_SysColumnEncryptionKey(isNullable, false);
                    }
                    if (((xsiType.Name == this.id15_SysColumnMasterKey) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read147_SysColumnMasterKey(isNullable, false);
                    }
                    if (((xsiType.Name == this.id76_SysDatabaseScopedCredential) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read10_SysDatabaseScopedCredential(isNullable, false);
                    }
                    if (((xsiType.Name == this.id14_SysRemoteDatabase) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read145_SysRemoteDatabase(isNullable, false);
                    }
                    if (((xsiType.Name == this.id15_SysSecurityPolicy) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read144_SysSecurityPolicy(isNullable, false);
                    }
                    if (((xsiType.Name == this.id16_SysExternalFileFormat) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read140_SysExternalFileFormat(isNullable, false);
                    }
                    if (((xsiType.Name == this.id17_SysExternalDataSource) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read139_SysExternalDataSource(isNullable, false);
                    }
                    if (((xsiType.Name == this.id78_SysExternalTable) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read141_SysExternalTable(isNullable, false);
                    }
                    if (((xsiType.Name == this.id15_SysSystemProcedureParameter) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read131_SysSystemProcedureParameter(isNullable, false);
                    }
                    if (((xsiType.Name == this.id16_SysServerPrincipal) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read128_SysServerPrincipal(isNullable, false);
                    }
                    if (((xsiType.Name == this.id17_SysLinkedServer) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read127_SysLinkedServer(isNullable, false);
                    }
                    if (((xsiType.Name == this.id18_SysCollation) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read126_SysCollation(isNullable, false);
                    }
                    if (((xsiType.Name == this.id19_SysComment) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read125_SysComment(isNullable, false);
                    }
                    if (((xsiType.Name == this.id20_SysFullTextPropertyList) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read124_SysFullTextPropertyList(isNullable, false);
                    }
                    if (((xsiType.Name == this.id21_SysDatabaseProperty) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read121_SysDatabaseProperty(isNullable, false);
                    }
                    if (((xsiType.Name == this.id22_SysDatabaseEntry) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read120_SysDatabaseEntry(isNullable, false);
                    }
                    if (((xsiType.Name == this.id23_SysExecutableColumnDependency) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read118_SysExecutableColumnDependency(isNullable, false);
                    }
                    if (((xsiType.Name == this.id24_Item) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read117_Item(isNullable, false);
                    }
                    if (((xsiType.Name == this.id25_SysExecutableDependency) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read116_SysExecutableDependency(isNullable, false);
                    }
                    if (((xsiType.Name == this.id26_SysRoleMember) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read115_SysRoleMember(isNullable, false);
                    }
                    if (((xsiType.Name == this.id27_SysSchema) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read114_SysSchema(isNullable, false);
                    }
                    if (((xsiType.Name == this.id28_SysType) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read113_SysType(isNullable, false);
                    }
                    if (((xsiType.Name == this.id29_SysFileGroup) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read112_SysFileGroup(isNullable, false);
                    }
                    if (((xsiType.Name == this.id30_SysParameter) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read111_SysParameter(isNullable, false);
                    }
                    if (((xsiType.Name == this.id31_SysColumn) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read110_SysColumn(isNullable, false);
                    }
                    if (((xsiType.Name == this.id32_SysXMLSchemaCollection) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read109_SysXMLSchemaCollection(isNullable, false);
                    }
                    if (((xsiType.Name == this.id33_SysServiceContract) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read105_SysServiceContract(isNullable, false);
                    }
                    if (((xsiType.Name == this.id34_SysService) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read103_SysService(isNullable, false);
                    }
                    if (((xsiType.Name == this.id35_SysServiceMessageType) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read101_SysServiceMessageType(isNullable, false);
                    }
                    if (((xsiType.Name == this.id36_SysEventNotification) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read99_SysEventNotification(isNullable, false);
                    }
                    if (((xsiType.Name == this.id37_SysSymmetricKey) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read95_SysSymmetricKey(isNullable, false);
                    }
                    if (((xsiType.Name == this.id38_SysCertificate) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read93_SysCertificate(isNullable, false);
                    }
                    if (((xsiType.Name == this.id39_SysAsymmetricKey) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read92_SysAsymmetricKey(isNullable, false);
                    }
                    if (((xsiType.Name == this.id40_SysFullTextStopList) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read89_SysFullTextStopList(isNullable, false);
                    }
                    if (((xsiType.Name == this.id41_SysDatabase) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read87_SysDatabase(isNullable, false);
                    }
                    if (((xsiType.Name == this.id42_SysFullTextCatalog) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read86_SysFullTextCatalog(isNullable, false);
                    }
                    if (((xsiType.Name == this.id43_SysPartitionScheme) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read85_SysPartitionScheme(isNullable, false);
                    }
                    if (((xsiType.Name == this.id44_SysPartitionFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read82_SysPartitionFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id45_SysAssemblyType) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read80_SysAssemblyType(isNullable, false);
                    }
                    if (((xsiType.Name == this.id46_SysPlanGuide) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read77_SysPlanGuide(isNullable, false);
                    }
                    if (((xsiType.Name == this.id47_SysRemoteServiceBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read75_SysRemoteServiceBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id48_SysRoute) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read74_SysRoute(isNullable, false);
                    }
                    if (((xsiType.Name == this.id49_SysBrokerPriority) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read73_SysBrokerPriority(isNullable, false);
                    }
                    if (((xsiType.Name == this.id50_SysAssemblyFile) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read72_SysAssemblyFile(isNullable, false);
                    }
                    if (((xsiType.Name == this.id51_SysAssembly) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read71_SysAssembly(isNullable, false);
                    }
                    if (((xsiType.Name == this.id52_SysBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read59_SysBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id53_SysTypeDefaultBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read119_SysTypeDefaultBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id54_SysColumnRuleBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read62_SysColumnRuleBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id55_SysColumnDefaultBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read61_SysColumnDefaultBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id56_SysTypeRuleBinding) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read60_SysTypeRuleBinding(isNullable, false);
                    }
                    if (((xsiType.Name == this.id57_SysDefinableEntry) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read54_SysDefinableEntry(isNullable, false);
                    }
                    if (((xsiType.Name == this.id58_SysDDLTrigger) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read56_SysDDLTrigger(isNullable, false);
                    }
                    if (((xsiType.Name == this.id59_SysAssemblyDDLTrigger) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read50_SysAssemblyDDLTrigger(isNullable, false);
                    }
                    if (((xsiType.Name == this.id60_SysIndexObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        // Index-like types are all dispatched from this one method, so one list of
                        // SysEntry can hold indexes, statistics and other entries side by side.
                        return this.Read14_SysIndexObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id61_SysSpatialIndex) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read108_SysSpatialIndex(isNullable, false);
                    }
                    if (((xsiType.Name == this.id62_SysIndex) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read68_SysIndex(isNullable, false);
                    }
                    if (((xsiType.Name == this.id63_SysStatistics) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read65_SysStatistics(isNullable, false);
                    }
                    if (((xsiType.Name == this.id64_SysXMLIndex) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read16_SysXMLIndex(isNullable, false);
                    }
                    if (((xsiType.Name == this.id65_SysAttachableProperty) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read11_SysAttachableProperty(isNullable, false);
                    }
                    if (((xsiType.Name == this.id66_SysPermission) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read79_SysPermission(isNullable, false);
                    }
                    if (((xsiType.Name == this.id67_SysExtendedProperty) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read13_SysExtendedProperty(isNullable, false);
                    }
                    if (((xsiType.Name == this.id68_SysObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read9_SysObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id69_SysSequence) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read122_SysSequence(isNullable, false);
                    }
                    if (((xsiType.Name == this.id70_SysServiceQueue) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read63_SysServiceQueue(isNullable, false);
                    }
                    if (((xsiType.Name == this.id71_SysAggregateFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read38_SysAggregateFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id72_SysAssemblyProgrammableObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read34_SysAssemblyProgrammableObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id73_SysAssemblyTableFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read42_SysAssemblyTableFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id74_SysAssemblyScalarFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read40_SysAssemblyScalarFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id75_SysAssemblyStoredProcedure) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read35_SysAssemblyStoredProcedure(isNullable, false);
                    }
                    if (((xsiType.Name == this.id76_SysTableChildObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read21_SysTableChildObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id77_SysTableChildDefinableObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read51_SysTableChildDefinableObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id78_SysDMLTrigger) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read53_SysDMLTrigger(isNullable, false);
                    }
                    if (((xsiType.Name == this.id79_SysAssemblyDMLTrigger) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read47_SysAssemblyDMLTrigger(isNullable, false);
                    }
                    if (((xsiType.Name == this.id80_SysConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read22_SysConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id81_SysForeignKeyConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read32_SysForeignKeyConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id82_SysUniqueConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read28_SysUniqueConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id83_SysDefinableConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read25_SysDefinableConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id84_SysDefaultConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read29_SysDefaultConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id85_SysCheckConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read26_SysCheckConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id86_SysPrimaryKeyConstraint) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read24_SysPrimaryKeyConstraint(isNullable, false);
                    }
                    if (((xsiType.Name == this.id87_SysDefinableObject) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read18_SysDefinableObject(isNullable, false);
                    }
                    if (((xsiType.Name == this.id88_SysUserSystemStoredProcedure) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read130_SysUserSystemStoredProcedure(isNullable, false);
                    }
                    if (((xsiType.Name == this.id89_SysSystemStoredProcedure) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read129_SysSystemStoredProcedure(isNullable, false);
                    }
                    if (((xsiType.Name == this.id90_SysTableFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read44_SysTableFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id91_SysInlineTableFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read43_SysInlineTableFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id92_SysScalarFunction) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read39_SysScalarFunction(isNullable, false);
                    }
                    if (((xsiType.Name == this.id93_SysView) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read37_SysView(isNullable, false);
                    }
                    if (((xsiType.Name == this.id94_SysReplicationFilterProcedure) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read36_SysReplicationFilterProcedure(isNullable, false);
                    }
                    if (((xsiType.Name == this.id95_SysStoredProcedure) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read33_SysStoredProcedure(isNullable, false);
                    }
                    if (((xsiType.Name == this.id96_SysRule) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read20_SysRule(isNullable, false);
                    }
                    if (((xsiType.Name == this.id97_SysDefault) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read19_SysDefault(isNullable, false);
                    }
                    if (((xsiType.Name == this.id98_SysSynonym) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read17_SysSynonym(isNullable, false);
                    }
                    if (((xsiType.Name == this.id99_SysTable) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        // An entry typed SysTable is read through Read10_SysTable; the list
                        // element keeps its declared type SysEntry while holding the concrete
                        // object.
                        return this.Read10_SysTable(isNullable, false);
                    }
                    if (((xsiType.Name == this.id100_SysDatabasePrincipal) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read6_SysDatabasePrincipal(isNullable, false);
                    }
                    if (((xsiType.Name == this.id101_SysDatabaseUser) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read58_SysDatabaseUser(isNullable, false);
                    }
                    if (((xsiType.Name == this.id102_SysApplicationRole) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read8_SysApplicationRole(isNullable, false);
                    }
                    if (((xsiType.Name == this.id103_SysDatabaseRole) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        return this.Read7_SysDatabaseRole(isNullable, false);
                    }
                    if (((xsiType.Name == this.id104_SysFullTextIndex) 
                                && (xsiType.Namespace == this.id2_Item))) {
                        // A SysFullTextIndex type routes back to Read5_SysFullTextIndex. This is
                        // how a referenced index that itself lists referenced indexes is read: the
                        // two methods call each other as deep as the XML nests.
                        return this.Read5_SysFullTextIndex(isNullable, false);
                    }
                    // Any xsi:type not listed above raises the unknown-type exception, including a
                    // listed name in a different namespace. This happens even when the element is
                    // also nil, because the throw comes before the null check.
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // Reached only with no xsi:type or with SysEntry's own type name; a nil element then
            // yields null, which the list loop in Read5_SysFullTextIndex adds as a null entry.
            if (isNull) {
                return null;
            }
            // A non-nil element with no concrete xsi:type cannot be built, so the method throws
            // rather than return an empty object. For example, a bare SysEntry element with no
            // xsi:nil ends here.
            throw this.CreateAbstractTypeException("SysEntry", "");
        }
        
        /// <summary>
        ///Read method for the SchemaElements.Concrete.SysFullTextIndex XmlElement.
        ///</summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex Read5_SysFullTextIndex(bool isNullable, bool checkType) {
            // Reads one full-text index element into a new SysFullTextIndex. With checkType true,
            // only a missing xsi:type or SysFullTextIndex in the id2_Item namespace is accepted.
            // Read133_SysEntry calls this with checkType false, after making that same test
            // itself.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            // This reader has no subtypes to hand off to, so any other xsi:type, even a related
            // one, throws in the else branch.
            if (checkType) {
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id104_SysFullTextIndex) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // A nil element returns null before any object exists; ReadNull has already consumed
            // the element.
            if (isNull) {
                return null;
            }
            // Properties start with whatever the SysFullTextIndex constructor sets. Any child
            // element missing from the XML leaves that starting value in place.
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // FullTextIndexColumns is given an empty list before any child is read, so the
            // returned object has a non-null column list even when the XML has no
            // FullTextIndexColumns element. ReferencedFullTextIndexes is left as the constructor
            // set it.
            if ((o.FullTextIndexColumns == null)) {
                o.FullTextIndexColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> a_9_0 = o.FullTextIndexColumns;
            // Flags for the scalar children: once a scalar has been read, its flag stops a second
            // element of the same name from overwriting it, and that element goes to UnknownNode
            // instead. For example, ObjectID elements holding 5 then 7 leave ObjectID at 5. The
            // two list children are not guarded this way.
            bool[] paramsRead = new bool[10];
            // Every attribute other than a namespace declaration is passed to UnknownNode with the
            // new object as owner, since no property is mapped to an attribute.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // The attribute loop leaves the reader on the last attribute. IsEmptyElement only
            // means something on the element node, so without this step an element that has
            // attributes and no content would be taken for one with content.
            this.Reader.MoveToElement();
            // A self-closing element is consumed by Skip. The object returned then holds only
            // constructor values plus the empty column list.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            // ReadStartElement steps inside the element. MoveToContent then passes over
            // whitespace, comments and processing instructions, so the loop starts on the first
            // child or on the end tag.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations1 = 0;
            // whileIterations1 and readerCount1 feed CheckReaderCount at the bottom of the loop.
            // That call compares ReaderCount with the previous pass, so a pass that consumed
            // nothing fails instead of looping forever.
            int readerCount1 = this.ReaderCount;
            // The loop runs until the closing tag, or until None at the end of input. Every branch
            // must consume its node so the next pass sees a new one. Children may come in any
            // order, because each pass tests every name.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                // Only element nodes are matched against names; any other content reaching here
                // goes to the UnknownNode call at the end of this loop body.
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Names are compared by reference, not by value. A match therefore needs
                    // Reader.LocalName and the id field to be the same string instance from the
                    // reader's name table; equal text held in a different instance would not
                    // match.
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // An xsi:nil wrapper is consumed by ReadNull and leaves the referenced
                        // list as it was.
                        if ((!this.ReadNull())) {
                            // The property is read again on every wrapper, so a second
                            // ReferencedFullTextIndexes element appends to the same list rather
                            // than replacing it.
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0_0_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // When the property holds no list, the wrapper and all its entries are
                            // skipped and no list is created. An empty wrapper is skipped in
                            // either case, adding nothing.
                            if (((a_0_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                // Each inner loop has its own counters, so a stalled pass inside
                                // the wrapper is caught separately from the outer loop.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations0 = 0;
                                int readerCount0 = this.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Only children named SysEntry in id2_Item become entries.
                                        // Each entry is read with isNullable and checkType both
                                        // true, so xsi:nil adds a null item and xsi:type chooses
                                        // the concrete class.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_0_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // The result is cast only to the declared SysEntry
                                                // type. For example, an entry with
                                                // xsi:type="SysFullTextIndex" is built by a
                                                // recursive call to Read5_SysFullTextIndex and
                                                // stored as a SysEntry.
                                                a_0_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.SysEntry)(this.Read133_SysEntry(true, true))));
                                            }
                                        }
                                        else {
                                            // The expected-name string tells the unknown-node
                                            // handler which name was wanted. The owner is null
                                            // because the stray node belongs to the list wrapper,
                                            // not to the index object.
                                            this.UnknownNode(((object)(null)), ":SysEntry");
                                        }
                                    }
                                    else {
                                        // Non-element content inside the wrapper, such as stray
                                        // text, is reported the same way.
                                        this.UnknownNode(((object)(null)), ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations0, ref readerCount0);
                                }
                                // Consumes the wrapper's end tag; the outer loop then resumes at
                                // the next sibling of the wrapper.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // ReadElementString reads the element's text and moves past its end tag.
                        // XmlConvert.ToInt32 allows surrounding whitespace and a sign, but throws
                        // FormatException for "abc" and OverflowException for "2147483648".
                        if (((paramsRead[1] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID)) 
                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                            o.ObjectID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            // UniqueIndexID follows the same read-once and Int32 parsing rules as
                            // ObjectID.
                            if (((paramsRead[2] == false) 
                                        && ((object)(this.Reader.LocalName) == (object)(this.id107_UniqueIndexID)) 
                                        && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                o.UniqueIndexID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                // FulltextCatalogID follows the same read-once and Int32 parsing
                                // rules.
                                if (((paramsRead[3] == false) 
                                            && ((object)(this.Reader.LocalName) == (object)(this.id108_FulltextCatalogID)) 
                                            && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                    o.FulltextCatalogID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    paramsRead[3] = true;
                                }
                                else {
                                    if (((paramsRead[4] == false) 
                                                && ((object)(this.Reader.LocalName) == (object)(this.id109_IsEnabled)) 
                                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                        // XmlConvert.ToBoolean accepts only "true", "false", "1"
                                        // and "0", with surrounding whitespace ignored. Other
                                        // text, such as "True" or "yes", throws FormatException.
                                        o.IsEnabled = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                        paramsRead[4] = true;
                                    }
                                    else {
                                        if (((paramsRead[5] == false) 
                                                    && ((object)(this.Reader.LocalName) == (object)(this.id110_ChangeTrackingState)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                            // The element text is mapped by Read2_Item, which
                                            // matches case-sensitively, so "auto" throws while
                                            // "Auto" succeeds.
                                            o.ChangeTrackingState = this.Read2_Item(Reader.ReadElementString());
                                            paramsRead[5] = true;
                                        }
                                        else {
                                            // StoplistID uses the same Int32 parsing; a repeated
                                            // StoplistID element goes to UnknownNode.
                                            if (((paramsRead[6] == false) 
                                                        && ((object)(this.Reader.LocalName) == (object)(this.id111_StoplistID)) 
                                                        && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                                o.StoplistID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                paramsRead[6] = true;
                                            }
                                            else {
                                                // DataSpaceID uses the same Int32 parsing and
                                                // read-once flag.
                                                if (((paramsRead[7] == false) 
                                                            && ((object)(this.Reader.LocalName) == (object)(this.id112_DataSpaceID)) 
                                                            && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                                    o.DataSpaceID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                    paramsRead[7] = true;
                                                }
                                                else {
                                                    // PropertyListID is the last scalar; an element
                                                    // reaching the else branch is either a column list
                                                    // or something unknown.
                                                    if (((paramsRead[8] == false) 
                                                                && ((object)(this.Reader.LocalName) == (object)(this.id113_PropertyListID)) 
                                                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                                        o.PropertyListID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                        paramsRead[8] = true;
                                                    }
                                                    else {
                                                        // This wrapper has no read-once flag, so several
                                                        // wrappers merge into one list. For example,
                                                        // wrappers with 2 and 3 columns give 5 entries.
                                                        if (((object)(this.Reader.LocalName) == (object)(this.id114_FullTextIndexColumns)) 
                                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                                            if ((!this.ReadNull())) {
                                                                if ((o.FullTextIndexColumns == null)) {
                                                                    o.FullTextIndexColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>();
                                                                }
                                                                System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> a_9_0_0 = o.FullTextIndexColumns;
                                                                // An empty column wrapper adds nothing, and the list
                                                                // stays non-null.
                                                                if (this.Reader.IsEmptyElement) {
                                                                    this.Reader.Skip();
                                                                }
                                                                else {
                                                                    this.Reader.ReadStartElement();
                                                                    this.Reader.MoveToContent();
                                                                    int whileIterations2 = 0;
                                                                    int readerCount2 = this.ReaderCount;
                                                                    while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                                                                && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                                                        if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                                                            // Only SysFullTextIndexColumn children become
                                                                            // columns. Each is read with isNullable true, so
                                                                            // xsi:nil adds a null entry to the list.
                                                                            if (((object)(this.Reader.LocalName) == (object)(this.id115_SysFullTextIndexColumn)) 
                                                                                        && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                                                                if ((a_9_0_0 == null)) {
                                                                                    this.Reader.Skip();
                                                                                }
                                                                                else {
                                                                                    a_9_0_0.Add(((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)(this.Read4_SysFullTextIndexColumn(true, true))));
                                                                                }
                                                                            }
                                                                            else {
                                                                                // Other element names inside the column wrapper are
                                                                                // reported with the expected column name, and no
                                                                                // object as owner.
                                                                                this.UnknownNode(((object)(null)), ":SysFullTextIndexColumn");
                                                                            }
                                                                        }
                                                                        else {
                                                                            this.UnknownNode(((object)(null)), ":SysFullTextIndexColumn");
                                                                        }
                                                                        this.Reader.MoveToContent();
                                                                        // Counters separate from the outer loop detect a
                                                                        // pass inside the column wrapper that consumes
                                                                        // nothing.
                                                                        this.CheckReaderCount(ref whileIterations2, ref readerCount2);
                                                                    }
                                                                    // Consumes the column wrapper's end tag, returning
                                                                    // control to the index's child loop.
                                                                    this.ReadEndElement();
                                                                }
                                                            }
                                                        }
                                                        else {
                                                            // Reached by any unrecognized child element, and by
                                                            // a repeat of a scalar already read. The string
                                                            // lists every accepted child name for the
                                                            // unknown-node handler.
                                                            this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :UniqueIndexID, :FulltextCatalogID, :IsEnabled, :ChangeTrackingState, :StoplistID, :DataSpaceID, :PropertyListID, :FullTextIndexColumns");
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else {
                    // Text or other non-element content directly inside the index element is
                    // reported here with the same list of expected names.
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :ObjectID, :UniqueIndexID, :FulltextCatalogID, :IsEnabled, :ChangeTrackingState, :StoplistID, :DataSpaceID, :PropertyListID, :FullTextIndexColumns");
                }
                this.Reader.MoveToContent();
                // Runs after every pass, whichever branch was taken, so even a branch that
                // consumed nothing is caught.
                this.CheckReaderCount(ref whileIterations1, ref readerCount1);
            }
            // Consumes the index's end tag so the caller's loop continues after this element.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        ///Read method for the SchemaElements.Concrete.SysFullTextIndexColumn XmlElement.
        ///</summary>
        private Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn Read4_SysFullTextIndexColumn(bool isNullable, bool checkType) {
            // Reads one column element. It has the same shape as Read5_SysFullTextIndex, with
            // three Int32 children and no nested lists. Read5_SysFullTextIndex calls it with both
            // flags true, so a column may be nil but may not carry another xsi:type.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            // Only a missing xsi:type or SysFullTextIndexColumn in id2_Item is accepted; any other
            // type throws.
            if (checkType) {
                if (((xsiType == null) 
                            || ((xsiType.Name == this.id115_SysFullTextIndexColumn) 
                            && (xsiType.Namespace == this.id2_Item)))) {
                }
                else {
                    throw this.CreateUnknownTypeException(xsiType);
                }
            }
            // A nil column returns null, and Read5_SysFullTextIndex adds it to the list as is.
            if (isNull) {
                return null;
            }
            Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn o = new Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn();
            // Flags 0 to 2 guard ColumnID, TypeColumnID and LanguageID. For example, ColumnID
            // elements holding 3 then 4 keep 3, and the second goes to UnknownNode.
            bool[] paramsRead = new bool[3];
            // As in the index reader, non-namespace attributes are reported to UnknownNode with
            // the column as owner.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // Moves back from the attributes so IsEmptyElement is tested on the element itself.
            this.Reader.MoveToElement();
            // A self-closing column element is consumed and returned with constructor values only.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations3 = 0;
            // These counters let CheckReaderCount catch a pass that does not advance the reader.
            int readerCount3 = this.ReaderCount;
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Children may come in any order; each name is compared by reference against
                    // the atomized id field.
                    if (((paramsRead[0] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id116_ColumnID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // Text parsing follows XmlConvert.ToInt32, which throws on non-numeric or
                        // out-of-range text.
                        o.ColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                        paramsRead[0] = true;
                    }
                    else {
                        if (((paramsRead[1] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(this.id117_TypeColumnID)) 
                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                            // TypeColumnID uses the same parsing and read-once flag.
                            o.TypeColumnID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((object)(this.Reader.LocalName) == (object)(this.id118_LanguageID)) 
                                        && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                                // LanguageID uses the same parsing and read-once flag.
                                o.LanguageID = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[2] = true;
                            }
                            else {
                                // Unknown child names and repeated scalars are reported with the
                                // three accepted names.
                                this.UnknownNode(((object)(o)), ":ColumnID, :TypeColumnID, :LanguageID");
                            }
                        }
                    }
                }
                else {
                    // Non-element content directly inside the column element is reported the same
                    // way.
                    this.UnknownNode(((object)(o)), ":ColumnID, :TypeColumnID, :LanguageID");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations3, ref readerCount3);
            }
            // Consumes the column's end tag so the column-list loop moves on to the next sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        ///Read method for the Enumerations.SchemaElements.FullTextIndexChangeTrackingState XmlElement.
        ///</summary>
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState Read2_Item(string s) {
            // A C# switch on a string compares exactly, with case sensitivity, so only the four
            // spellings below are accepted. Any other text, including an empty string, reaches the
            // default branch.
            switch (s) {
                case "None":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.None;
                case "Manual":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.Manual;
                case "Auto":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.Auto;
                case "Off":
                    return Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.Off;
                default:
                    // The exception is built from the rejected text and the enum type; no fallback
                    // value is returned.
                    throw this.CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState));
            }
        }
    }
}
