using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Events;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Helper;

namespace Garvibex.SchemaEngine.Comparison
{
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SchemaComparer
    {
        public SchemaContainer LeftContainer { get; set; }
        public SchemaContainer RightContainer { get; set; }
        public ComparisonOptions Options { get; set; }

        private List<SchemaDifference> _results;

        public IEnumerable<SchemaDifference> Results { get { return _results ?? Enumerable.Empty<SchemaDifference>(); } }
        
        public SchemaComparer(SchemaContainer leftContainer, SchemaContainer rightContainer, ComparisonOptions options)
        {
            LeftContainer = leftContainer;
            RightContainer = rightContainer;

            if (LeftContainer.Mode != ContainerMode.Comparison || RightContainer.Mode != ContainerMode.Comparison) 
                throw new ArgumentException("Both containers must be loaded with ContainerMode.Comparison to run a schema comparison.");

            Options = options;
        }

        #region Object initializations

        /// <summary>
        /// List of schema objects that should be compared sequentially when running a comparison.
        /// </summary>
        private SchemaComparisonObjectType[] _compareObjectTypeList
        {
            get
            {
                return new SchemaComparisonObjectType[]
                {
                    new SchemaComparisonObjectType(_compareSysSequences, DatabaseObjectSubClass.Sequence),
                    new SchemaComparisonObjectType(_compareSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
                    new SchemaComparisonObjectType(_compareSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
                    new SchemaComparisonObjectType(_compareSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
                    new SchemaComparisonObjectType(_compareSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
                    new SchemaComparisonObjectType(_compareSysTables, DatabaseObjectSubClass.Table),
                    new SchemaComparisonObjectType(_compareSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
                    new SchemaComparisonObjectType(_compareSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
                    new SchemaComparisonObjectType(_compareSysSynonyms, DatabaseObjectSubClass.Synonym),
                    new SchemaComparisonObjectType(_compareSysStandaloneDefaults, DatabaseObjectSubClass.Default),
                    new SchemaComparisonObjectType(_compareSysStandaloneRules, DatabaseObjectSubClass.Rule),
                    new SchemaComparisonObjectType(_compareSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
                    new SchemaComparisonObjectType(_compareSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
                    new SchemaComparisonObjectType(_compareSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
                    new SchemaComparisonObjectType(_compareSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
                    new SchemaComparisonObjectType(_compareSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
                    new SchemaComparisonObjectType(_compareSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
                    new SchemaComparisonObjectType(_compareSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure),
                    new SchemaComparisonObjectType(_compareSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
                    new SchemaComparisonObjectType(_compareSysViews, DatabaseObjectSubClass.View),
                    new SchemaComparisonObjectType(_compareSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction),
                    new SchemaComparisonObjectType(_compareSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
                    new SchemaComparisonObjectType(_compareSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction),
                    new SchemaComparisonObjectType(_compareSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction),
                    new SchemaComparisonObjectType(_compareSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
                    new SchemaComparisonObjectType(_compareSysTableFunctions, DatabaseObjectSubClass.TableFunction),
                    new SchemaComparisonObjectType(_compareSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
                    new SchemaComparisonObjectType(_compareSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger),
                    new SchemaComparisonObjectType(_compareSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
                    new SchemaComparisonObjectType(_compareSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger),
                    new SchemaComparisonObjectType(_compareSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
                    new SchemaComparisonObjectType(_compareSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
                    new SchemaComparisonObjectType(_compareSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
                    new SchemaComparisonObjectType(_compareSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
                    new SchemaComparisonObjectType(_compareSysServiceQueues, DatabaseObjectSubClass.ServiceQueue),
                    new SchemaComparisonObjectType(_compareSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
                    new SchemaComparisonObjectType(_compareSysIndexes, DatabaseObjectSubClass.Index),
                    new SchemaComparisonObjectType(_compareSysAssemblies, DatabaseObjectSubClass.Assembly),
                    new SchemaComparisonObjectType(_compareSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile),
                    new SchemaComparisonObjectType(_compareSysServiceBrokerPriorities, DatabaseObjectSubClass.BrokerPriority),
                    new SchemaComparisonObjectType(_compareSysRoutes, DatabaseObjectSubClass.Route),
                    new SchemaComparisonObjectType(_compareSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding),
                    new SchemaComparisonObjectType(_compareSysPlanGuides, DatabaseObjectSubClass.PlanGuide),
                    new SchemaComparisonObjectType(_compareSysDatabasePermissions, DatabaseObjectSubClass.Permission),
                    new SchemaComparisonObjectType(_compareSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
                    new SchemaComparisonObjectType(_compareSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction),
                    new SchemaComparisonObjectType(_compareSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme),
                    new SchemaComparisonObjectType(_compareSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog),
                    new SchemaComparisonObjectType(_compareSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex),
                    new SchemaComparisonObjectType(_compareSysFullTextStopLists, DatabaseObjectSubClass.FullTextStopList),
                    new SchemaComparisonObjectType(_compareSysFullTextPropertyLists, DatabaseObjectSubClass.FullTextPropertyList),
                    new SchemaComparisonObjectType(_compareSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey),
                    new SchemaComparisonObjectType(_compareSysCertificates, DatabaseObjectSubClass.Certificate),
                    new SchemaComparisonObjectType(_compareSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey),
                    new SchemaComparisonObjectType(_compareSysEventNotifications, DatabaseObjectSubClass.EventNotification),
                    new SchemaComparisonObjectType(_compareSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType),
                    new SchemaComparisonObjectType(_compareSysServices, DatabaseObjectSubClass.Service),
                    new SchemaComparisonObjectType(_compareSysServiceContracts, DatabaseObjectSubClass.ServiceContract),
                    new SchemaComparisonObjectType(_compareSysSpatialIndexes, DatabaseObjectSubClass.SpatialIndex),
                    new SchemaComparisonObjectType(_compareSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection),
                    new SchemaComparisonObjectType(_compareSysDataSpaces, DatabaseObjectSubClass.FileGroup),
                    new SchemaComparisonObjectType(_compareSysUserDefinedTypes, DatabaseObjectSubClass.Type),
                    new SchemaComparisonObjectType(_compareSysSchemas, DatabaseObjectSubClass.Schema),
                    new SchemaComparisonObjectType(_compareSysRoleMembers, DatabaseObjectSubClass.RoleMember),
                    new SchemaComparisonObjectType(_compareSysExternalDataSources, DatabaseObjectSubClass.ExternalDataSource),
                    new SchemaComparisonObjectType(_compareSysExternalFileFormats, DatabaseObjectSubClass.ExternalFileFormat),
                    new SchemaComparisonObjectType(_compareSysExternalTables, DatabaseObjectSubClass.ExternalTable),
                    new SchemaComparisonObjectType(_compareSysSecurityPredicates, DatabaseObjectSubClass.SecurityPolicy),
                    new SchemaComparisonObjectType(_compareSysDatabaseScopedCredentials, DatabaseObjectSubClass.Credential),
                    new SchemaComparisonObjectType(_compareSysColumnMasterKeys, DatabaseObjectSubClass.ColumnMasterKey),
                    new SchemaComparisonObjectType(_compareSysColumnEncryptionKeys, DatabaseObjectSubClass.ColumnEncryptionKey),
                    new SchemaComparisonObjectType(_compareSysSysRemoteDatabases, DatabaseObjectSubClass.RemoteDatabase),

                };
            }
        }

        private void _compareSysSysRemoteDatabases(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysRemoteDatabase>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysColumnMasterKeys(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysColumnMasterKey>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysColumnEncryptionKeys(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysColumnEncryptionKey>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDatabaseScopedCredentials(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDatabaseScopedCredential>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysExternalDataSources(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExternalDataSource>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysExternalFileFormats(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExternalFileFormat>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysExternalTables(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExternalTable>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSecurityPredicates(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSecurityPolicy>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDatabaseUsers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDatabaseUser>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDatabaseRoles(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDatabaseRole>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysApplicationRoles(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysApplicationRole>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysTables(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysTable>.GetDifferences(LeftContainer, RightContainer, Options));
        }

        private void _compareSysExtendedProperties(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExtendedProperty>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysXMLIndexes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysXmlIndex>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSynonyms(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSynonym>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysStandaloneDefaults(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDefault>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysStandaloneRules(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysRule>.GetDifferences(LeftContainer, RightContainer, Options));
        }

        private void _compareSysPrimaryKeyConstraints(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysPrimaryKeyConstraint>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysCheckConstraints(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysCheckConstraint>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysUniqueConstraints(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysUniqueConstraint>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDefaultConstraints(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDefaultConstraint>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysForeignKeyConstraints(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysForeignKeyConstraint>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysStoredProcedures(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysStoredProcedure>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyStoredProcedures(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyStoredProcedure>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysReplicationFilterProcedures(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysReplicationFilterProcedure>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysViews(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysView>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAggregateFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAggregateFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysScalarFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysScalarFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyScalarFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyScalarFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyTableFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyTableFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysInlineTableFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysInlineTableFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysTableFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysTableFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyDMLTriggers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyDmlTrigger>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyDDLTriggers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyDdlTrigger>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDMLTriggers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDmlTrigger>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDDLTriggers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDdlTrigger>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysUserDefinedTypeDefaultBindings(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysTypeDefaultBinding>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysUserDefinedTypeRuleBindings(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysTypeRuleBinding>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysColumnDefaultBindings(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysColumnDefaultBinding>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysColumnRuleBindings(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysColumnRuleBinding>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysServiceQueues(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysServiceQueue>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysStatisticsCollections(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysStatistics>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysIndexes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysIndex>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblies(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssembly>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyFiles(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyFile>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysServiceBrokerPriorities(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysBrokerPriority>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysRoutes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysRoute>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysRemoteServiceBindings(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysRemoteServiceBinding>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysPlanGuides(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysPlanGuide>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDatabasePermissions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysPermission>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAssemblyUserDefinedTypes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAssemblyType>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysPartitionFunctions(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysPartitionFunction>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysPartitionSchemes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysPartitionScheme>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysFullTextCatalogs(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysFullTextCatalog>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysFullTextIndexes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysFullTextIndex>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysFullTextStopLists(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysFullTextStopList>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSequences(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSequence>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDatabaseProperties(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysDatabaseProperty>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysFullTextPropertyLists(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysFullTextPropertyList>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysAsymmetricKeys(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysAsymmetricKey>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysCertificates(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysCertificate>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSymmetricKeys(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSymmetricKey>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysEventNotifications(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysEventNotification>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysServiceMessageTypes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysServiceMessageType>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysServices(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysService>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysServiceContracts(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysServiceContract>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSpatialIndexes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSpatialIndex>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysXMLSchemaCollections(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysXmlSchemaCollection>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysDataSpaces(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysFileGroup>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysUserDefinedTypes(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysType>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysSchemas(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysSchema>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysRoleMembers(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysRoleMember>.GetDifferences(LeftContainer, RightContainer, Options));
        }



        private void _compareSysExecutableDependencies(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExecutableDependency>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysExecutableXMLCollectionDependencies(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExecutableXmlCollectionDependency>.GetDifferences(LeftContainer, RightContainer, Options));
        }
        private void _compareSysExecutableColumnDependencies(SchemaContainer LeftContainer, SchemaContainer RightContainer, ComparisonOptions Options, List<SchemaDifference> DifferenceList)
        {
            DifferenceList.AddRange(SchemaObjectComparer<SysExecutableColumnDependency>.GetDifferences(LeftContainer, RightContainer, Options));
        }

        #endregion

        public event EventHandler<SchemaCompareProgressEvent> SchemaItemTypeComparing;
        public event EventHandler<SchemaCompareCompleteEvent> SchemaCompareComplete;

        /// <summary>
        /// Run main comparison.
        /// </summary>
        public IList<SchemaDifference> Compare()
        {
            _results = new List<SchemaDifference>();

            var schemaItemsToCompare = new List<SchemaComparisonObjectType>();

            foreach (var objectTypeCompare in _compareObjectTypeList)
            {
                if (LeftContainer.Contains(objectTypeCompare.ObjectSubClass))
                {
                    schemaItemsToCompare.Add(objectTypeCompare);
                }
                else if (RightContainer.Contains(objectTypeCompare.ObjectSubClass))
                {
                    schemaItemsToCompare.Add(objectTypeCompare);
                }
            }

            var totalToCompare = schemaItemsToCompare.Count;
            
            var compareCount = 0;

            foreach (var itemToCompare in schemaItemsToCompare)
            {
                SchemaItemTypeComparing.Raise(this, new SchemaCompareProgressEvent(compareCount, totalToCompare, itemToCompare.ObjectSubClass.GetPlural()));

                itemToCompare.ComparisonDelegate(LeftContainer, RightContainer, Options, _results);

                compareCount++;
            }

            SchemaCompareComplete.Raise(this, new SchemaCompareCompleteEvent(totalToCompare));

            return _results;
        }
    }
}
