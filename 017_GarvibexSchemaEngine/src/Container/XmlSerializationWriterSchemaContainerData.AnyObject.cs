/*
 * Serializes one value whose type is known only at run time into XML through the base
 * XmlSerializationWriter, picking the output form from the value's exact runtime type. A null
 * value becomes a nil element or nothing, depending on isNullable. Otherwise, when needType is
 * false, a chain of exact Type comparisons sends schema element classes to their own Write
 * methods, writes exact List<T> instances and enum values inline under an xsi:type attribute, and
 * hands everything else to WriteTypedPrimitive. When needType is true, or the value is a plain
 * object, only an empty element named n is written.
 */
namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Collections.Generic;
    using System.ComponentModel;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// Writes o as one element named n in namespace ns. isNullable decides what a null o
        /// produces, and needType false asks the method to work out the output form from o itself.
        /// Each branch returns right after its write, so a call produces the output of a single
        /// branch. The two lines at the end run only when needType is true or o is exactly an
        /// object.
        /// </summary>
        private void Write1_Object(string n, string ns, object o, bool isNullable, bool needType) {
            // The null test comes before GetType because calling GetType on null would throw
            // NullReferenceException. It also keeps null away from the empty-element tail, which
            // would otherwise be reached when needType is true.
            if ((o == null)) {
                if (isNullable) {
                    // For a nullable slot, null is written as an element named n carrying xsi:nil
                    // set to true, so a reader can tell a null value from an absent element.
                    this.WriteNullTagLiteral(n, ns);
                }
                // Both null cases return here. With isNullable false nothing at all is written, so
                // the element is simply absent from the output; for example, Write1_Object("Item",
                // "", null, false, false) leaves the writer untouched.
                return;
            }
            // Only needType false runs the type dispatch. With needType true the chain is skipped
            // and control drops to the tail, which writes an empty element whatever o is. For
            // example, Write1_Object("x", "", someValue, false, true) gives just an empty x
            // element with no content taken from someValue.
            if ((needType == false)) {
                // GetType gives the exact runtime type and every test below uses ==, so a value
                // matches only the branch that names its own class, never one naming a base class.
                // As long as no type is tested twice, moving a branch changes only how many
                // comparisons run before it is reached, not which writer is chosen.
                System.Type t = o.GetType();
                // A value whose runtime type is exactly object matches this empty branch, skips
                // the remaining tests and falls to the tail, which writes an empty element named n
                // with no xsi:type. Without this branch such a value would reach
                // WriteTypedPrimitive at the end of the chain.
                if ((t == typeof(object))) {
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue))) {
                    // Each class branch follows this shape. The cast cannot fail because the type
                    // was just matched exactly. n, ns and isNullable are forwarded unchanged, and
                    // the trailing true sits where this method takes needType. The return stops
                    // the chain once the delegate has run.
                    this.Write16_SysColumnEncryptionKeyValue(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey))) {
                    // SysColumnEncryptionKey, SysColumnMasterKey and SysColumnEncryptionKeyValue
                    // each have their own branch. Because matching is exact, a value of any one of
                    // them reaches only its own writer, whatever the relation between the classes.
                    this.Write148_SysColumnEncryptionKey(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey))) {
                    this.Write147_SysColumnMasterKey(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Container.SchemaContainerData))) {
                    // SchemaContainerData comes from this same Container namespace rather than
                    // SchemaElements, yet it is dispatched like the schema element classes. A
                    // container passed as an untyped value is therefore handed to
                    // Write136_SchemaContainerData instead of WriteTypedPrimitive.
                    this.Write136_SchemaContainerData(n, ns, ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate))) {
                    // Security predicate and security policy values are matched here and two
                    // branches below. The order between them does not matter, because neither test
                    // can accept the other's exact type.
                    this.Write143_SysSecurityPredicate(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase))) {
                    this.Write145_SysRemoteDatabase(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy))) {
                    this.Write144_SysSecurityPolicy(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat))) {
                    // The three external object classes are tested one after another, and each is
                    // sent to its own writer with the same forwarded arguments. A value whose
                    // class derives from one of them but is not listed itself skips all three and
                    // ends at WriteTypedPrimitive.
                    this.Write140_SysExternalFileFormat(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource))) {
                    this.Write139_SysExternalDataSource(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable))) {
                    this.Write141_SysExternalTable(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential))) {
                    // SysDatabaseScopedCredential goes to Write10_SysDatabaseScopedCredential. A
                    // separate Write10_SysTable appears further down, so the two methods share a
                    // numeric prefix and are told apart only by their full names and parameter
                    // types.
                    this.Write10_SysDatabaseScopedCredential(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry))) {
                    // SysSubEntry is taken from the SchemaElements namespace, not Concrete. A
                    // value typed exactly as SysSubEntry is written by Write3_SysSubEntry.
                    // Instances of any other class reach a writer only if that class has its own
                    // branch in this chain.
                    this.Write3_SysSubEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry))) {
                    // The List<SysFullTextPropertyListEntry> branch near the end calls the same
                    // Write123_SysFullTextPropertyListEntry for each item. A single entry and a
                    // listed entry are therefore written by one method.
                    this.Write123_SysFullTextPropertyListEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage))) {
                    // SysServiceContractMessageUsage and SysServiceContractUsage each have a
                    // single-value branch here and a list branch further down. The list branches
                    // reuse Write104_SysServiceContractMessageUsage and
                    // Write102_SysServiceContractUsage respectively.
                    this.Write104_SysServiceContractMessageUsage(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage))) {
                    this.Write102_SysServiceContractUsage(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType))) {
                    // Write98_SysEventNotificationEventType writes the value here and also every
                    // item of a List<SysEventNotificationEventType>. Only the element name
                    // differs: n here, and the fixed SysEventNotificationEventType in the list
                    // branch.
                    this.Write98_SysEventNotificationEventType(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord))) {
                    // SysFullTextStopWord and SysPartitionSchemeDestination below follow the same
                    // pairing: a direct branch here and a list branch later, both calling the one
                    // per-type writer.
                    this.Write88_SysFullTextStopWord(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination))) {
                    this.Write84_SysPartitionSchemeDestination(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue))) {
                    // SysPartitionFunctionBoundaryValue goes to Write81_Item. The
                    // List<SysPartitionFunctionBoundaryValue> branch calls the same method for
                    // each item, so a change to how one boundary value is written affects both
                    // paths.
                    this.Write81_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference))) {
                    // Write70_SysAssemblyReference writes a single SysAssemblyReference here and
                    // each element of a List<SysAssemblyReference> later in the chain.
                    this.Write70_SysAssemblyReference(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn))) {
                    // Index column and statistics column classes have direct branches here and
                    // list branches later. Both forms share Write67_SysIndexColumn and
                    // Write64_SysStatisticsColumn respectively.
                    this.Write67_SysIndexColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn))) {
                    this.Write64_SysStatisticsColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent))) {
                    // The four trigger event classes, DDL, DML and their assembly variants, are
                    // each matched exactly and sent to their own writer. They are distinct from
                    // the DmlTriggerEvent and DdlTriggerEvent enum types, which get inline
                    // branches further down.
                    this.Write55_SysDDLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent))) {
                    this.Write52_SysDMLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent))) {
                    this.Write49_SysAssemblyDDLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent))) {
                    this.Write46_SysAssemblyDMLTriggerEvent(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn))) {
                    // SysAssemblyTableFunctionOrderColumn goes to Write41_Item. The
                    // List<SysAssemblyTableFunctionOrderColumn> branch uses the same method for
                    // each of its items.
                    this.Write41_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn))) {
                    // The foreign key, unique and primary key constraint column classes each
                    // dispatch to their own writer. The matching list types near the end use the
                    // same three writers item by item.
                    this.Write31_SysForeignKeyConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn))) {
                    this.Write27_SysUniqueConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn))) {
                    this.Write23_SysPrimaryKeyConstraintColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn))) {
                    // SysFullTextIndexColumn goes to Write4_SysFullTextIndexColumn, which the
                    // List<SysFullTextIndexColumn> branch also calls for every item.
                    this.Write4_SysFullTextIndexColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysEntry))) {
                    // A value typed exactly as SysEntry, from the SchemaElements namespace, is
                    // written by Write133_SysEntry, and the List<SysEntry> branch uses the same
                    // writer for each item. A value of any other class does not match here,
                    // whatever its base.
                    this.Write133_SysEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysEntry)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter))) {
                    // SysUserSystemProcedureParameter goes to Write132_Item, and
                    // SysSystemProcedureParameter goes to Write131_SysSystemProcedureParameter.
                    // The two are separate exact tests, so the order between them changes nothing.
                    this.Write132_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemProcedureParameter)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter))) {
                    this.Write131_SysSystemProcedureParameter(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemProcedureParameter)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal))) {
                    // The server principal, linked server and collation values are matched here
                    // one by one. They are forwarded with the same arguments as every other class
                    // branch.
                    this.Write128_SysServerPrincipal(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServerPrincipal)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer))) {
                    this.Write127_SysLinkedServer(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysLinkedServer)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation))) {
                    this.Write126_SysCollation(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCollation)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment))) {
                    this.Write125_SysComment(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysComment)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList))) {
                    this.Write124_SysFullTextPropertyList(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyList)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty))) {
                    // SysDatabaseProperty and SysDatabaseEntry are separate exact tests. Neither
                    // branch accepts the other's type, and neither accepts the SysDatabase class
                    // matched later.
                    this.Write121_SysDatabaseProperty(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseProperty)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry))) {
                    this.Write120_SysDatabaseEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseEntry)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency))) {
                    // The three executable dependency classes, for a column, an XML collection and
                    // the plain form, are each tested exactly. The XML collection one is written
                    // by Write117_Item.
                    this.Write118_SysExecutableColumnDependency(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableColumnDependency)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency))) {
                    this.Write117_Item(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableXmlCollectionDependency)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency))) {
                    this.Write116_SysExecutableDependency(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExecutableDependency)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember))) {
                    // Role members, schemas, types, file groups, parameters and columns follow in
                    // this part of the chain. Each has one exact test and one delegate call, with
                    // no shared handling between them.
                    this.Write115_SysRoleMember(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoleMember)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema))) {
                    this.Write114_SysSchema(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSchema)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysType))) {
                    this.Write113_SysType(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysType)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup))) {
                    this.Write112_SysFileGroup(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFileGroup)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter))) {
                    this.Write111_SysParameter(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysParameter)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn))) {
                    this.Write110_SysColumn(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumn)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection))) {
                    // SysXmlSchemaCollection is sent to Write109_SysXMLSchemaCollection. The
                    // casing in the method name differs from the class name, so a text search for
                    // one spelling will not find the other.
                    this.Write109_SysXMLSchemaCollection(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlSchemaCollection)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract))) {
                    this.Write105_SysServiceContract(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContract)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysService))) {
                    this.Write103_SysService(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysService)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType))) {
                    this.Write101_SysServiceMessageType(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceMessageType)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification))) {
                    this.Write99_SysEventNotification(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotification)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey))) {
                    // Symmetric keys, certificates and asymmetric keys each have their own writer.
                    // The SymmetricKeyAlgorithm, AsymmetricKeyAlgorithm and
                    // PrivateKeyEncryptionType enum types are handled by inline enum branches near
                    // the end, not through these writers.
                    this.Write95_SysSymmetricKey(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSymmetricKey)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate))) {
                    this.Write93_SysCertificate(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey))) {
                    this.Write92_SysAsymmetricKey(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList))) {
                    this.Write89_SysFullTextStopList(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase))) {
                    // SysDatabase is matched here, separately from SysDatabaseEntry and
                    // SysDatabaseProperty above.
                    this.Write87_SysDatabase(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog))) {
                    this.Write86_SysFullTextCatalog(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme))) {
                    // SysPartitionScheme and SysPartitionFunction have their own writers. Their
                    // destination and boundary value classes were matched earlier as single values
                    // and are matched again as lists near the end.
                    this.Write85_SysPartitionScheme(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction))) {
                    this.Write82_SysPartitionFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType))) {
                    this.Write80_SysAssemblyType(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide))) {
                    this.Write77_SysPlanGuide(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding))) {
                    this.Write75_SysRemoteServiceBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteServiceBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute))) {
                    // SysRoute, SysRemoteServiceBinding and SysBrokerPriority each get one exact
                    // test and their own writer.
                    this.Write74_SysRoute(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRoute)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority))) {
                    this.Write73_SysBrokerPriority(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysBrokerPriority)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile))) {
                    this.Write72_SysAssemblyFile(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyFile)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly))) {
                    // SysAssembly and SysAssemblyFile are matched separately. Because the
                    // comparison is exact, a SysAssemblyFile never reaches Write71_SysAssembly.
                    this.Write71_SysAssembly(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssembly)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysBinding))) {
                    // SysBinding from the SchemaElements namespace is matched exactly, so only a
                    // value whose class is SysBinding itself reaches Write59_SysBinding. The four
                    // binding classes tested next each go to their own writer.
                    this.Write59_SysBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding))) {
                    this.Write119_SysTypeDefaultBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeDefaultBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding))) {
                    this.Write62_SysColumnRuleBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnRuleBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding))) {
                    this.Write61_SysColumnDefaultBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnDefaultBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding))) {
                    this.Write60_SysTypeRuleBinding(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTypeRuleBinding)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry))) {
                    // SysDefinableEntry, like the other classes taken from SchemaElements rather
                    // than Concrete, is tested among the concrete classes. Because the test is
                    // exact, its position relative to them has no effect on which writer runs.
                    this.Write54_SysDefinableEntry(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableEntry)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger))) {
                    this.Write56_SysDDLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDdlTrigger)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger))) {
                    this.Write50_SysAssemblyDDLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject))) {
                    // SysIndexObject is matched exactly. SysSpatialIndex, SysIndex, SysStatistics
                    // and SysXmlIndex each have their own branch right after it.
                    this.Write14_SysIndexObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex))) {
                    this.Write108_SysSpatialIndex(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex))) {
                    this.Write68_SysIndex(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndex)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics))) {
                    this.Write65_SysStatistics(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatistics)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex))) {
                    // SysXmlIndex goes to Write16_SysXMLIndex, while SysColumnEncryptionKeyValue
                    // went to Write16_SysColumnEncryptionKeyValue at the top of the chain. The
                    // shared prefix therefore does not identify a single method.
                    this.Write16_SysXMLIndex(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysXmlIndex)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty))) {
                    // SysAttachableProperty, SysPermission and SysExtendedProperty each go to
                    // their own writer, with no branch shared among them.
                    this.Write11_SysAttachableProperty(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysAttachableProperty)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission))) {
                    this.Write79_SysPermission(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPermission)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty))) {
                    this.Write13_SysExtendedProperty(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExtendedProperty)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysObject))) {
                    // SysObject is matched exactly. A value whose class derives from SysObject but
                    // has no branch of its own misses this test and ends at WriteTypedPrimitive.
                    this.Write9_SysObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence))) {
                    this.Write122_SysSequence(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSequence)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue))) {
                    this.Write63_SysServiceQueue(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction))) {
                    this.Write38_SysAggregateFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject))) {
                    // SysAssemblyProgrammableObject and the assembly table function, scalar
                    // function and stored procedure classes that follow are all separate exact
                    // tests.
                    this.Write34_SysAssemblyProgrammableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction))) {
                    this.Write42_SysAssemblyTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction))) {
                    this.Write40_SysAssemblyScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyScalarFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure))) {
                    this.Write35_SysAssemblyStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject))) {
                    // SysTableChildObject and SysTableChildDefinableObject are distinct exact
                    // tests, so each is written by its own method.
                    this.Write21_SysTableChildObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysTableChildObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject))) {
                    this.Write51_SysTableChildDefinableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysTableChildDefinableObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger))) {
                    // The DML trigger and assembly DML trigger classes are matched here, apart
                    // from the DDL trigger classes tested earlier.
                    this.Write53_SysDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger))) {
                    this.Write47_SysAssemblyDMLTrigger(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDmlTrigger)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysConstraint))) {
                    // SysConstraint and SysDefinableConstraint are matched exactly. Each concrete
                    // constraint class, foreign key, unique, default, check and primary key, has
                    // its own branch around them.
                    this.Write22_SysConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint))) {
                    this.Write32_SysForeignKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint))) {
                    this.Write28_SysUniqueConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint))) {
                    this.Write25_SysDefinableConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint))) {
                    this.Write29_SysDefaultConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefaultConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint))) {
                    this.Write26_SysCheckConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCheckConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint))) {
                    this.Write24_SysPrimaryKeyConstraint(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject))) {
                    // SysDefinableObject is matched exactly. The stored procedure, function, view,
                    // rule, default, synonym and table classes after it each have their own exact
                    // test.
                    this.Write18_SysDefinableObject(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure))) {
                    this.Write130_SysUserSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure))) {
                    this.Write129_SysSystemStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction))) {
                    this.Write44_SysTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction))) {
                    this.Write43_SysInlineTableFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction))) {
                    this.Write39_SysScalarFunction(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView))) {
                    this.Write37_SysView(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure))) {
                    this.Write36_SysReplicationFilterProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure))) {
                    this.Write33_SysStoredProcedure(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule))) {
                    this.Write20_SysRule(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault))) {
                    this.Write19_SysDefault(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym))) {
                    this.Write17_SysSynonym(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable))) {
                    // SysTable is one of the last class tests, so a table value passes every
                    // comparison above before it is written. This affects only the time the
                    // dispatch takes, not which writer runs.
                    this.Write10_SysTable(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal))) {
                    // SysDatabasePrincipal is matched exactly, followed by the database user,
                    // application role and database role classes.
                    this.Write6_SysDatabasePrincipal(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser))) {
                    this.Write58_SysDatabaseUser(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole))) {
                    this.Write8_SysApplicationRole(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole))) {
                    this.Write7_SysDatabaseRole(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex))) {
                    // SysFullTextIndex is the last class branch. After it come the exact List<T>
                    // types and enum types, which are written inline rather than delegated.
                    this.Write5_SysFullTextIndex(n, ns, ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex)(o)), isNullable, true);
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>))) {
                    // An exact List<SysEntry> is written inline: one wrapper element named n, an
                    // xsi:type of ArrayOfSysEntry in the empty namespace, then one child per item.
                    // A list with a different element type, a subclass of List or an array does
                    // not match this test.
                    this.Writer.WriteStartElement(n, ns);
                    // The xsi:type attribute must be written right after the start tag and before
                    // any child, because XmlWriter rejects attributes once element content has
                    // begun. Moving this call after the loop would make the writer throw.
                    this.WriteXsiType("ArrayOfSysEntry", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o));
                    // With three items, the loop calls Write133_SysEntry three times in list
                    // order, each with the fixed name SysEntry, the empty namespace, isNullable
                    // true and needType false. With zero items, the wrapper holds only its
                    // xsi:type attribute.
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            // Children are written with an empty namespace argument whatever ns
                            // is. Because isNullable is true, a null item is still passed to the
                            // per-item writer rather than skipped here.
                            this.Write133_SysEntry("SysEntry", "", list[i], true, false);
                        }
                    }
                    // The end tag closes the wrapper opened above. Every inline branch pairs
                    // WriteStartElement and WriteEndElement on Writer itself, instead of using the
                    // object-taking pair at the end of the method.
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState))) {
                    // Enum branches write a single element with text content: a start tag named n,
                    // an xsi:type naming the enum, the text from the enum's converter, then the
                    // end tag.
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("FullTextIndexChangeTrackingState", "");
                    // The unboxing cast is exact because t equals the enum type. Write2_Item turns
                    // the value into the text written as the element's only content, and
                    // XmlWriter.WriteString escapes any markup characters in that text.
                    this.Writer.WriteString(this.Write2_Item(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // ArrayOfSysFullTextIndexColumn wraps children named SysFullTextIndexColumn.
                    // Each child is written by Write4_SysFullTextIndexColumn with isNullable true
                    // and needType false.
                    this.WriteXsiType("ArrayOfSysFullTextIndexColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write4_SysFullTextIndexColumn("SysFullTextIndexColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass))) {
                    // DatabaseObjectClass comes from the Enumerations namespace rather than
                    // Enumerations.SchemaElements. It is written the same way, with its text
                    // produced by Write12_DatabaseObjectClass.
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DatabaseObjectClass", "");
                    this.Writer.WriteString(this.Write12_DatabaseObjectClass(((global::Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The xsi:type literal XMLIndexSecondaryType differs in casing from the CLR
                    // enum name XmlIndexSecondaryType. The literal, not the CLR name, appears in
                    // the output, so renaming the enum leaves the XML unchanged, while editing
                    // this string changes it.
                    this.WriteXsiType("XMLIndexSecondaryType", "");
                    this.Writer.WriteString(this.Write15_XMLIndexSecondaryType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.XmlIndexSecondaryType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Primary key constraint columns are wrapped as
                    // ArrayOfSysPrimaryKeyConstraintColumn with children named
                    // SysPrimaryKeyConstraintColumn. A list of two items gives two calls to
                    // Write23_SysPrimaryKeyConstraintColumn inside one wrapper.
                    this.WriteXsiType("ArrayOfSysPrimaryKeyConstraintColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write23_SysPrimaryKeyConstraintColumn("SysPrimaryKeyConstraintColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Unique constraint columns use the same wrapper pattern, with
                    // ArrayOfSysUniqueConstraintColumn as the type and SysUniqueConstraintColumn
                    // as each child name.
                    this.WriteXsiType("ArrayOfSysUniqueConstraintColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUniqueConstraintColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write27_SysUniqueConstraintColumn("SysUniqueConstraintColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("ForeignKeyReferentialAction", "");
                    // The referential action enum is converted to text by
                    // Write30_ForeignKeyReferentialAction, and the element holds only that text.
                    this.Writer.WriteString(this.Write30_ForeignKeyReferentialAction(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ForeignKeyReferentialAction)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Foreign key constraint columns are wrapped as
                    // ArrayOfSysForeignKeyConstraintColumn, and each item goes to
                    // Write31_SysForeignKeyConstraintColumn.
                    this.WriteXsiType("ArrayOfSysForeignKeyConstraintColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysForeignKeyConstraintColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write31_SysForeignKeyConstraintColumn("SysForeignKeyConstraintColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("ArrayOfSysAssemblyTableFunctionOrderColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            // The items are written by Write41_Item but are named
                            // SysAssemblyTableFunctionOrderColumn. The element name comes from
                            // this literal, not from the writer's name.
                            this.Write41_Item("SysAssemblyTableFunctionOrderColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The literal DMLTriggerEvent differs in casing from the CLR enum
                    // DmlTriggerEvent. This enum branch is separate from the SysDMLTriggerEvent
                    // class branch and from the List<SysDMLTriggerEvent> branch.
                    this.WriteXsiType("DMLTriggerEvent", "");
                    this.Writer.WriteString(this.Write45_DMLTriggerEvent(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DmlTriggerEvent)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Assembly DML trigger events are wrapped as
                    // ArrayOfSysAssemblyDMLTriggerEvent, and each item is written by
                    // Write46_SysAssemblyDMLTriggerEvent.
                    this.WriteXsiType("ArrayOfSysAssemblyDMLTriggerEvent", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDMLTriggerEvent>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write46_SysAssemblyDMLTriggerEvent("SysAssemblyDMLTriggerEvent", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent))) {
                    this.Writer.WriteStartElement(n, ns);
                    // As with the DML enum, the literal DDLTriggerEvent uses different casing from
                    // the CLR enum DdlTriggerEvent, and the literal is what appears in the output.
                    this.WriteXsiType("DDLTriggerEvent", "");
                    this.Writer.WriteString(this.Write48_DDLTriggerEvent(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Assembly DDL trigger events are wrapped as
                    // ArrayOfSysAssemblyDDLTriggerEvent, and each item is written by
                    // Write49_SysAssemblyDDLTriggerEvent.
                    this.WriteXsiType("ArrayOfSysAssemblyDDLTriggerEvent", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write49_SysAssemblyDDLTriggerEvent("SysAssemblyDDLTriggerEvent", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // ArrayOfSysDMLTriggerEvent holds SysDMLTriggerEvent class values, not
                    // DmlTriggerEvent enum values. A List<DmlTriggerEvent> has no branch in this
                    // chain and would reach WriteTypedPrimitive.
                    this.WriteXsiType("ArrayOfSysDMLTriggerEvent", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDMLTriggerEvent>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write52_SysDMLTriggerEvent("SysDMLTriggerEvent", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // DDL trigger event classes get the same wrapper treatment, with child
                    // elements named SysDDLTriggerEvent.
                    this.WriteXsiType("ArrayOfSysDDLTriggerEvent", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write55_SysDDLTriggerEvent("SysDDLTriggerEvent", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The principal type enum is converted by Write57_DatabasePrincipalType and
                    // written as the element's text.
                    this.WriteXsiType("DatabasePrincipalType", "");
                    this.Writer.WriteString(this.Write57_DatabasePrincipalType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Statistics columns are wrapped as ArrayOfSysStatisticsColumn, and each item
                    // goes to Write64_SysStatisticsColumn.
                    this.WriteXsiType("ArrayOfSysStatisticsColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write64_SysStatisticsColumn("SysStatisticsColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression))) {
                    this.Writer.WriteStartElement(n, ns);
                    // DataCompression values become text through Write66_DataCompression.
                    this.WriteXsiType("DataCompression", "");
                    this.Writer.WriteString(this.Write66_DataCompression(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Index columns are wrapped as ArrayOfSysIndexColumn, and each item is written
                    // by Write67_SysIndexColumn.
                    this.WriteXsiType("ArrayOfSysIndexColumn", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write67_SysIndexColumn("SysIndexColumn", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The assembly permission set enum is written as text produced by
                    // Write69_AssemblyPermissionSet.
                    this.WriteXsiType("AssemblyPermissionSet", "");
                    this.Writer.WriteString(this.Write69_AssemblyPermissionSet(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Assembly references are wrapped as ArrayOfSysAssemblyReference, and each
                    // item is named SysAssemblyReference.
                    this.WriteXsiType("ArrayOfSysAssemblyReference", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write70_SysAssemblyReference("SysAssemblyReference", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType))) {
                    this.Writer.WriteStartElement(n, ns);
                    // PlanGuideScopeType and the DatabasePermissionState branch after it are
                    // simple enum elements, each with its own converter.
                    this.WriteXsiType("PlanGuideScopeType", "");
                    this.Writer.WriteString(this.Write76_PlanGuideScopeType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DatabasePermissionState", "");
                    this.Writer.WriteString(this.Write78_DatabasePermissionState(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("ArrayOfSysPartitionFunctionBoundaryValue", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            // The boundary values are named SysPartitionFunctionBoundaryValue and
                            // written by Write81_Item, the same writer used for a single boundary
                            // value earlier in the chain.
                            this.Write81_Item("SysPartitionFunctionBoundaryValue", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DataSpaceType", "");
                    this.Writer.WriteString(this.Write83_DataSpaceType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DurabilityType", "");
                    // Write83_DurabilityType shares its prefix with Write83_DataSpaceType one
                    // branch above. Both convert their own enum to text and are separate methods.
                    this.Writer.WriteString(this.Write83_DurabilityType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Partition scheme destinations are wrapped as
                    // ArrayOfSysPartitionSchemeDestination, and each item goes to
                    // Write84_SysPartitionSchemeDestination.
                    this.WriteXsiType("ArrayOfSysPartitionSchemeDestination", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write84_SysPartitionSchemeDestination("SysPartitionSchemeDestination", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Full-text stop words are wrapped as ArrayOfSysFullTextStopWord, with each
                    // child named SysFullTextStopWord.
                    this.WriteXsiType("ArrayOfSysFullTextStopWord", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write88_SysFullTextStopWord("SysFullTextStopWord", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The private key encryption, asymmetric and symmetric algorithm enums each
                    // follow the inline enum pattern with their own converter.
                    this.WriteXsiType("PrivateKeyEncryptionType", "");
                    this.Writer.WriteString(this.Write90_PrivateKeyEncryptionType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("AsymmetricKeyAlgorithm", "");
                    this.Writer.WriteString(this.Write91_AsymmetricKeyAlgorithm(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("SymmetricKeyAlgorithm", "");
                    this.Writer.WriteString(this.Write94_SymmetricKeyAlgorithm(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass))) {
                    this.Writer.WriteStartElement(n, ns);
                    // EventNotificationClass and EventNotificationEvent are separate enum types
                    // with separate converters and xsi:type literals.
                    this.WriteXsiType("EventNotificationClass", "");
                    this.Writer.WriteString(this.Write96_EventNotificationClass(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("EventNotificationEvent", "");
                    this.Writer.WriteString(this.Write97_EventNotificationEvent(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Event notification event type values are wrapped as
                    // ArrayOfSysEventNotificationEventType, and each item is written by
                    // Write98_SysEventNotificationEventType.
                    this.WriteXsiType("ArrayOfSysEventNotificationEventType", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write98_SysEventNotificationEventType("SysEventNotificationEventType", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The validation enum is converted by Write100_ServiceMessageTypeValidation.
                    this.WriteXsiType("ServiceMessageTypeValidation", "");
                    this.Writer.WriteString(this.Write100_ServiceMessageTypeValidation(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Service contract usages are wrapped as ArrayOfSysServiceContractUsage. The
                    // message usage list in the next branch uses its own wrapper and writer.
                    this.WriteXsiType("ArrayOfSysServiceContractUsage", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write102_SysServiceContractUsage("SysServiceContractUsage", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("ArrayOfSysServiceContractMessageUsage", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write104_SysServiceContractMessageUsage("SysServiceContractMessageUsage", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType))) {
                    this.Writer.WriteStartElement(n, ns);
                    // The spatial index coordinate type enum and the grid density enum are written
                    // as text elements with their own xsi:type literals.
                    this.WriteXsiType("SpatialIndexCoordinateType", "");
                    this.Writer.WriteString(this.Write106_SpatialIndexCoordinateType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("SpatialIndexGridDensity", "");
                    this.Writer.WriteString(this.Write107_SpatialIndexGridDensity(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>))) {
                    this.Writer.WriteStartElement(n, ns);
                    // Full-text property list entries are wrapped as
                    // ArrayOfSysFullTextPropertyListEntry, and each item goes to
                    // Write123_SysFullTextPropertyListEntry.
                    this.WriteXsiType("ArrayOfSysFullTextPropertyListEntry", "");
                    global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry> list = ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry>)(o));
                    if ((list != null)) {
                        for (int i = 0; (i < list.Count); i = (i + 1)) {
                            this.Write123_SysFullTextPropertyListEntry("SysFullTextPropertyListEntry", "", list[i], true, false);
                        }
                    }
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.DatabaseServerType))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DatabaseServerType", "");
                    // DatabaseServerType and DatabaseServerVersion, like DatabaseObjectClass, come
                    // straight from the Enumerations namespace. They are the last inline branches
                    // before the fallback.
                    this.Writer.WriteString(this.Write134_DatabaseServerType(((global::Garvibex.SchemaEngine.Enumerations.DatabaseServerType)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else if ((t == typeof(global::Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion))) {
                    this.Writer.WriteStartElement(n, ns);
                    this.WriteXsiType("DatabaseServerVersion", "");
                    this.Writer.WriteString(this.Write135_DatabaseServerVersion(((global::Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion)(o))));
                    this.Writer.WriteEndElement();
                    return;
                }
                else {
                    // Any other runtime type, such as a string, an int or a bool, goes to
                    // WriteTypedPrimitive with xsiType true, which writes an element named n with
                    // an xsi:type for the primitive and its text. A schema class or List<T> with
                    // no branch above also lands here, so a newly serialized class needs its own
                    // branch in this chain.
                    this.WriteTypedPrimitive(n, ns, o, true);
                    return;
                }
            }
            // This line is reached only when needType is true or o is exactly an object. The start
            // tag is written with o attached, with writePrefixed false and with no extra namespace
            // declarations.
            this.WriteStartElement(n, ns, o, false, null);
            // WriteEndElement is given the same o as the start call above. Because nothing is
            // written between them, the output is an empty element named n in namespace ns, with
            // no xsi:type attribute.
            this.WriteEndElement(o);
        }
    }
}
