/*
 * Writes one SysEntry-typed value as XML by picking, from the object's exact runtime type, the
 * writer method for that type. The partial class extends the framework's XmlSerializationWriter,
 * so the null-element and unknown-type helpers used here come from that base class. Control enters
 * Write133_SysEntry with an element name, a namespace and two flags. A null object ends the call
 * early. Otherwise, when needType is false, a chain of exact type comparisons passes the narrowed
 * object on with the same name, namespace and nullability flag. A runtime type with no branch ends
 * in an exception.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Xml;


    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// n is the element name and ns is its namespace. Both reach the chosen writer unchanged,
        /// so the caller sets the element name, not the object's type. isNullable decides the
        /// outcome only in the null case; otherwise it is passed on. needType false asks this
        /// method to resolve the runtime type itself. When needType is true the whole type block is
        /// skipped, and the method returns without calling any other writer.
        /// </summary>
        private void Write133_SysEntry(string n, string ns, Garvibex.SchemaEngine.SchemaElements.SysEntry o, bool isNullable, bool needType) {
            // The cast to object makes this a plain reference comparison. Any == operator that a
            // SysEntry type might define is bypassed and cannot change how null is detected.
            if ((object)(o) == null) {
                // For example, o null with isNullable true writes an empty element named n in ns
                // and marked nil. With isNullable false nothing is written, and the element is
                // simply absent from the output.
                if (isNullable) WriteNullTagLiteral(n, ns);
                // Returning here keeps a null object away from the GetType call below, which would
                // throw a NullReferenceException on it.
                return;
            }
            // The type chain runs only when the caller has not already settled the type. Every
            // matching branch calls its writer with needType set to true, which is the value that,
            // in this method's own contract, means no further type lookup is wanted.
            if (!needType) {
                // GetType returns the most derived runtime type, and every test below uses ==
                // rather than is, so a match needs the exact type. An object of a subclass with no
                // branch of its own does not fall back to its base class's branch; it reaches the
                // exception at the end.
                System.Type t = o.GetType();
                // An object whose runtime type is exactly SysEntry matches this empty branch,
                // which keeps it away from the unknown-type exception. Control then leaves the
                // chain, and the method returns without calling any other writer.
                if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysEntry)) {
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)) {
                    // Each branch casts o to the type it just compared, and the cast cannot fail
                    // because t equals that type. The narrowed object goes to that type's writer
                    // together with the caller's n, ns and isNullable.
                    Write148_SysColumnEncryptionKey(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)(o)), isNullable, true);
                    // The return after each call ends the method once a writer has run, so neither
                    // a later test nor the closing throw is reached.
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)) {
                    // SysColumnMasterKey and SysColumnEncryptionKey are tested separately, and an
                    // object of one never matches the other's branch. Either test can therefore
                    // come first without changing which writer runs.
                    Write147_SysColumnMasterKey(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase)) {
                    Write145_SysRemoteDatabase(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy)) {
                    Write144_SysSecurityPolicy(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat)) {
                    Write140_SysExternalFileFormat(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource)) {
                    Write139_SysExternalDataSource(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential)) {
                    // Write10_SysDatabaseScopedCredential has the same numeric prefix as
                    // Write10_SysTable further down, but the two are different methods. The full
                    // method name, not the number, selects the writer, so check the type in the
                    // name when editing a call.
                    Write10_SysDatabaseScopedCredential(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable)) {
                    Write141_SysExternalTable(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)) {
                    // Matching is exact, so the order of this branch and the next one does not
                    // matter. A SysUserSystemProcedureParameter object equals only this type and
                    // goes to Write132_Item. A SysSystemProcedureParameter object fails this test
                    // and matches the next branch.
                    Write132_Item(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)) {
                    Write131_SysSystemProcedureParameter(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal)) {
                    Write128_SysServerPrincipal(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)) {
                    // The numbers in the writer names fall as the chain goes down here (128, 127,
                    // 126 and so on), but that pattern breaks later. Look up a writer by the type
                    // name it carries, not by its position.
                    Write127_SysLinkedServer(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation)) {
                    Write126_SysCollation(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)) {
                    Write125_SysComment(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)) {
                    Write124_SysFullTextPropertyList(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)) {
                    // SysDatabaseProperty and SysDatabaseEntry, just below, each have their own
                    // branch. An object is written by the writer named for its own runtime type,
                    // even when the declared type of the value it came from would allow either.
                    Write121_SysDatabaseProperty(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)) {
                    Write120_SysDatabaseEntry(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency)) {
                    Write118_SysExecutableColumnDependency(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency)) {
                    // Write117_Item handles exactly SysExecutableXmlCollectionDependency. A
                    // SysExecutableDependency or SysExecutableColumnDependency object fails this
                    // comparison and reaches its own branch instead.
                    Write117_Item(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency)) {
                    Write116_SysExecutableDependency(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember)) {
                    // A new SysEntry type needs its own branch somewhere in this chain with the
                    // matching cast and writer. Without one, objects of that type reach the
                    // exception at the end whenever needType is false.
                    Write115_SysRoleMember(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema)) {
                    Write114_SysSchema(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysType)) {
                    Write113_SysType(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysType)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup)) {
                    Write112_SysFileGroup(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter)) {
                    Write111_SysParameter(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn)) {
                    // For example, take a SysColumn object o with needType false. t is
                    // typeof(SysColumn), and every earlier comparison fails while this one
                    // succeeds. The call made is Write110_SysColumn(n, ns, column, isNullable,
                    // true), and the method returns right after it.
                    Write110_SysColumn(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection)) {
                    Write109_SysXMLSchemaCollection(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract)) {
                    Write105_SysServiceContract(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysService)) {
                    // Cost grows with position in the chain. This is the 30th comparison, so a
                    // SysService object is checked against 29 other types first, one Type equality
                    // each.
                    Write103_SysService(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysService)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType)) {
                    Write101_SysServiceMessageType(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification)) {
                    Write99_SysEventNotification(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)) {
                    // SysSymmetricKey, SysCertificate and SysAsymmetricKey each go to a separate
                    // writer. Since matching is exact, their relative order has no effect on the
                    // output.
                    Write95_SysSymmetricKey(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)) {
                    Write93_SysCertificate(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)) {
                    Write92_SysAsymmetricKey(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)) {
                    Write89_SysFullTextStopList(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)) {
                    // SysDatabase is compared separately from SysDatabaseEntry and
                    // SysDatabaseProperty above. An object that is exactly a SysDatabase only ever
                    // reaches Write87_SysDatabase.
                    Write87_SysDatabase(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)) {
                    Write86_SysFullTextCatalog(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)) {
                    Write85_SysPartitionScheme(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)) {
                    Write82_SysPartitionFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)) {
                    Write80_SysAssemblyType(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)) {
                    Write77_SysPlanGuide(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)) {
                    Write75_SysRemoteServiceBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)) {
                    // Every Concrete type in this stretch is matched only by its own name, so an
                    // object whose type derives from one of them, such as from SysRoute, has no
                    // branch here and ends in the exception.
                    Write74_SysRoute(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)) {
                    Write73_SysBrokerPriority(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)) {
                    Write72_SysAssemblyFile(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly)) {
                    Write71_SysAssembly(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysBinding)) {
                    // Types from the SchemaElements namespace itself, such as SysBinding here,
                    // also have branches. An object whose runtime type is exactly such a type is
                    // written by its own writer instead of being reported as unknown.
                    Write59_SysBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)) {
                    // SysTypeDefaultBinding is listed among the binding branches and handled by
                    // Write119_SysTypeDefaultBinding. Its number is far from its neighbours'
                    // numbers, which again shows that the numbers do not follow the chain's order.
                    Write119_SysTypeDefaultBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)) {
                    Write62_SysColumnRuleBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)) {
                    Write61_SysColumnDefaultBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)) {
                    Write60_SysTypeRuleBinding(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry)) {
                    // An object that is exactly a SysDefinableEntry goes to
                    // Write54_SysDefinableEntry. The trigger types tested next are matched only by
                    // their own names, never through this branch.
                    Write54_SysDefinableEntry(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)) {
                    Write56_SysDDLTrigger(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger)) {
                    Write50_SysAssemblyDDLTrigger(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysIndexObject)) {
                    // An object that is exactly a SysIndexObject is written here. SysSpatialIndex,
                    // SysIndex, SysStatistics and SysXmlIndex objects each skip this branch and
                    // match their own test below.
                    Write14_SysIndexObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysIndexObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)) {
                    // SysSpatialIndex and SysIndex are tested separately. Each object reaches only
                    // its own branch, whatever the order of the two tests.
                    Write108_SysSpatialIndex(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)) {
                    Write68_SysIndex(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)) {
                    Write65_SysStatistics(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)) {
                    Write16_SysXMLIndex(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty)) {
                    // An object that is exactly a SysAttachableProperty is written here.
                    // SysPermission and SysExtendedProperty objects fall through to the two tests
                    // that follow.
                    Write11_SysAttachableProperty(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)) {
                    Write79_SysPermission(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)) {
                    Write13_SysExtendedProperty(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysObject)) {
                    // Only an object whose runtime type is exactly SysObject matches here. Objects
                    // of any other type, including the Concrete types tested after this one, fail
                    // the comparison because t holds the most derived type.
                    Write9_SysObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence)) {
                    Write122_SysSequence(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)) {
                    Write63_SysServiceQueue(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)) {
                    Write38_SysAggregateFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)) {
                    // An object that is exactly a SysAssemblyProgrammableObject is written by
                    // Write34. The assembly function and procedure types below each need their own
                    // match and never reach this writer.
                    Write34_SysAssemblyProgrammableObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)) {
                    Write42_SysAssemblyTableFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)) {
                    Write40_SysAssemblyScalarFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)) {
                    Write35_SysAssemblyStoredProcedure(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)) {
                    // SysTableChildObject and SysTableChildDefinableObject are separate branches.
                    // An object that is exactly one of them goes to Write21 or Write51
                    // respectively.
                    Write21_SysTableChildObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)) {
                    Write51_SysTableChildDefinableObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)) {
                    Write53_SysDMLTrigger(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)) {
                    Write47_SysAssemblyDMLTrigger(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysConstraint)) {
                    // The five constraint types tested below each have their own branch beside the
                    // SysConstraint and SysDefinableConstraint branches. None of them is reached
                    // through another, so a new constraint type needs a branch of its own.
                    Write22_SysConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)) {
                    Write32_SysForeignKeyConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)) {
                    Write28_SysUniqueConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)) {
                    Write25_SysDefinableConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)) {
                    // A SysDefaultConstraint object matches only here. It does not match the
                    // SysDefinableConstraint test above, even though that test comes first in the
                    // chain.
                    Write29_SysDefaultConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)) {
                    Write26_SysCheckConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)) {
                    Write24_SysPrimaryKeyConstraint(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysDefinableObject)) {
                    // An object that is exactly a SysDefinableObject goes to Write18. The stored
                    // procedure, function, view, rule, default, synonym and table types that
                    // follow are each matched only by name.
                    Write18_SysDefinableObject(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysDefinableObject)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)) {
                    // SysUserSystemStoredProcedure and SysSystemStoredProcedure are compared
                    // exactly, so each object reaches only the writer named for its own type.
                    // Swapping these two branches would not change the output.
                    Write130_SysUserSystemStoredProcedure(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)) {
                    Write129_SysSystemStoredProcedure(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)) {
                    Write44_SysTableFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)) {
                    Write43_SysInlineTableFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)) {
                    Write39_SysScalarFunction(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)) {
                    Write37_SysView(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)) {
                    Write36_SysReplicationFilterProcedure(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)) {
                    // SysStoredProcedure is matched only by exact type.
                    // SysReplicationFilterProcedure and SysAssemblyStoredProcedure objects reach
                    // their own writers and never Write33_SysStoredProcedure.
                    Write33_SysStoredProcedure(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)) {
                    Write20_SysRule(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)) {
                    Write19_SysDefault(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)) {
                    Write17_SysSynonym(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)) {
                    // For example, a SysTable object passes through 88 failed comparisons before
                    // it matches this 89th test. It is then written by Write10_SysTable(n, ns,
                    // table, isNullable, true).
                    Write10_SysTable(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal)) {
                    // An object that is exactly a SysDatabasePrincipal is written here.
                    // SysDatabaseUser, SysApplicationRole and SysDatabaseRole objects each match
                    // one of the three tests that follow.
                    Write6_SysDatabasePrincipal(n, ns, ((Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)) {
                    Write58_SysDatabaseUser(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)) {
                    Write8_SysApplicationRole(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)) {
                    Write7_SysDatabaseRole(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)(o)), isNullable, true);
                    return;
                }
                else if (t == typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex)) {
                    // This is the last of 100 comparisons, the first being the empty SysEntry
                    // branch. A SysFullTextIndex object fails the 99 earlier tests before matching
                    // here.
                    Write5_SysFullTextIndex(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex)(o)), isNullable, true);
                    return;
                }
                else {
                    // This line is reached when needType is false and o's exact type has no
                    // branch, for example an object of a class derived from SysColumn.
                    // CreateUnknownTypeException from the base serializer builds the exception for
                    // o, and throwing it ends the write with nothing emitted by this method.
                    throw CreateUnknownTypeException(o);
                }
            }
        }
    }
}
