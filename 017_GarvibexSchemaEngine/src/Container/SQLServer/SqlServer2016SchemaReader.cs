namespace Garvibex.SchemaEngine.Container.SQLServer
{
    using System;
    using System.CodeDom.Compiler;
    using System.Data;
    using System.Globalization;
    using System.Reflection;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Properties;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    internal class SqlServer2016SchemaReader : SqlServerSchemaReader
    {
        internal override SchemaReadObjectType[] ComparisonReadDelegateList { get {
                return new SchemaReadObjectType[] {
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextPropertyLists), DatabaseObjectSubClass.FullTextPropertyList),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSequences), DatabaseObjectSubClass.Sequence),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseProperties), DatabaseObjectSubClass.DatabaseProperty),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseUsers), DatabaseObjectSubClass.DatabaseUser),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseRoles), DatabaseObjectSubClass.DatabaseRole),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysApplicationRoles), DatabaseObjectSubClass.ApplicationRole),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables), DatabaseObjectSubClass.Table),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExtendedProperties), DatabaseObjectSubClass.ExtendedProperty),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes), DatabaseObjectSubClass.XmlIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSynonyms), DatabaseObjectSubClass.Synonym),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneDefaults), DatabaseObjectSubClass.Default),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneRules), DatabaseObjectSubClass.Rule),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints), DatabaseObjectSubClass.PrimaryKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysCheckConstraints), DatabaseObjectSubClass.CheckConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints), DatabaseObjectSubClass.UniqueConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDefaultConstraints), DatabaseObjectSubClass.DefaultConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints), DatabaseObjectSubClass.ForeignKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStoredProcedures), DatabaseObjectSubClass.StoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyStoredProcedures), DatabaseObjectSubClass.AssemblyStoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysReplicationFilterProcedures), DatabaseObjectSubClass.ReplicationFilterProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews), DatabaseObjectSubClass.View),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAggregateFunctions), DatabaseObjectSubClass.AggregateFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysScalarFunctions), DatabaseObjectSubClass.ScalarFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyScalarFunctions), DatabaseObjectSubClass.AssemblyScalarFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyTableFunctions), DatabaseObjectSubClass.AssemblyTableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysInlineTableFunctions), DatabaseObjectSubClass.InlineTableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysTableFunctions), DatabaseObjectSubClass.TableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyDMLTriggers), DatabaseObjectSubClass.AssemblyDmlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyDDLTriggers), DatabaseObjectSubClass.AssemblyDdlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers), DatabaseObjectSubClass.DmlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDDLTriggers), DatabaseObjectSubClass.DdlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeDefaultBindings), DatabaseObjectSubClass.TypeDefaultBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeRuleBindings), DatabaseObjectSubClass.TypeRuleBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnDefaultBindings), DatabaseObjectSubClass.ColumnDefaultBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnRuleBindings), DatabaseObjectSubClass.ColumnRuleBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceQueues), DatabaseObjectSubClass.ServiceQueue),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies), DatabaseObjectSubClass.Assembly),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyFiles), DatabaseObjectSubClass.AssemblyFile),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceBrokerPriorities), DatabaseObjectSubClass.BrokerPriority),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoutes), DatabaseObjectSubClass.Route),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteServiceBindings), DatabaseObjectSubClass.RemoteServiceBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPlanGuides), DatabaseObjectSubClass.PlanGuide),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabasePermissions), DatabaseObjectSubClass.Permission),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes), DatabaseObjectSubClass.AssemblyType),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPartitionFunctions), DatabaseObjectSubClass.PartitionFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPartitionSchemes), DatabaseObjectSubClass.PartitionScheme),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextCatalogs), DatabaseObjectSubClass.FullTextCatalog),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextIndexes), DatabaseObjectSubClass.FullTextIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextStopLists), DatabaseObjectSubClass.FullTextStopList),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAsymmetricKeys), DatabaseObjectSubClass.AsymmetricKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysCertificates), DatabaseObjectSubClass.Certificate),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSymmetricKeys), DatabaseObjectSubClass.SymmetricKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysEventNotifications), DatabaseObjectSubClass.EventNotification),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceMessageTypes), DatabaseObjectSubClass.ServiceMessageType),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServices), DatabaseObjectSubClass.Service),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceContracts), DatabaseObjectSubClass.ServiceContract),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSpatialIndexes), DatabaseObjectSubClass.SpatialIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLSchemaCollections), DatabaseObjectSubClass.XmlSchemaCollection),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysParameters), DatabaseObjectSubClass.Parameter),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDataSpaces), DatabaseObjectSubClass.FileGroup),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes), DatabaseObjectSubClass.Type),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas), DatabaseObjectSubClass.Schema),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoleMembers), DatabaseObjectSubClass.RoleMember),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableDependencies), DatabaseObjectSubClass.ExecutableDependency),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableXMLCollectionDependencies), DatabaseObjectSubClass.ExecutableXmlCollectionDependency),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableColumnDependencies), DatabaseObjectSubClass.ExecutableColumnDependency),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalDataSources), DatabaseObjectSubClass.ExternalDataSource),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalFileFormats), DatabaseObjectSubClass.ExternalFileFormat),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalTables), DatabaseObjectSubClass.ExternalTable),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteDatabases), DatabaseObjectSubClass.RemoteDatabase),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSecurityPredicates), DatabaseObjectSubClass.SecurityPolicy),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseScopedCredentials), DatabaseObjectSubClass.Credential),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnMasterKeys), DatabaseObjectSubClass.ColumnMasterKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnEncryptionKeys), DatabaseObjectSubClass.ColumnEncryptionKey)};
            }
        }

        internal override SchemaReadObjectType[] NavigationReadDelegateList {
            get {
                return new SchemaReadObjectType[] {
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextPropertyLists), DatabaseObjectSubClass.FullTextPropertyList),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSequences), DatabaseObjectSubClass.Sequence),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseProperties), DatabaseObjectSubClass.DatabaseProperty),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabases), DatabaseObjectSubClass.DatabaseEntry),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysCollations), DatabaseObjectSubClass.Collation),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysLinkedServers), DatabaseObjectSubClass.LinkedServer),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServerPrincipals), DatabaseObjectSubClass.ServerPrincipal),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSystemStoredProcedures), DatabaseObjectSubClass.SystemStoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserSystemStoredProcedures), DatabaseObjectSubClass.UserSystemStoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSystemProcedureParameters), DatabaseObjectSubClass.SystemProcedureParameter),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserSystemProcedureParameters), DatabaseObjectSubClass.UserSystemProcedureParameter),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseUsers), DatabaseObjectSubClass.DatabaseUser),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseRoles), DatabaseObjectSubClass.DatabaseRole),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysApplicationRoles), DatabaseObjectSubClass.ApplicationRole),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables), DatabaseObjectSubClass.Table),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExtendedProperties), DatabaseObjectSubClass.ExtendedProperty),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes), DatabaseObjectSubClass.XmlIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSynonyms), DatabaseObjectSubClass.Synonym),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneDefaults), DatabaseObjectSubClass.Default),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneRules), DatabaseObjectSubClass.Rule),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints), DatabaseObjectSubClass.PrimaryKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysCheckConstraints), DatabaseObjectSubClass.CheckConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints), DatabaseObjectSubClass.UniqueConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDefaultConstraints), DatabaseObjectSubClass.DefaultConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints), DatabaseObjectSubClass.ForeignKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStoredProcedures), DatabaseObjectSubClass.StoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyStoredProcedures), DatabaseObjectSubClass.AssemblyStoredProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysReplicationFilterProcedures), DatabaseObjectSubClass.ReplicationFilterProcedure),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews), DatabaseObjectSubClass.View),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAggregateFunctions), DatabaseObjectSubClass.AggregateFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysScalarFunctions), DatabaseObjectSubClass.ScalarFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyScalarFunctions), DatabaseObjectSubClass.AssemblyScalarFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyTableFunctions), DatabaseObjectSubClass.AssemblyTableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysInlineTableFunctions), DatabaseObjectSubClass.InlineTableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysTableFunctions), DatabaseObjectSubClass.TableFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyDMLTriggers), DatabaseObjectSubClass.AssemblyDmlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyDDLTriggers), DatabaseObjectSubClass.AssemblyDdlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers), DatabaseObjectSubClass.DmlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDDLTriggers), DatabaseObjectSubClass.DdlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeDefaultBindings), DatabaseObjectSubClass.TypeDefaultBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeRuleBindings), DatabaseObjectSubClass.TypeRuleBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnDefaultBindings), DatabaseObjectSubClass.ColumnDefaultBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnRuleBindings), DatabaseObjectSubClass.ColumnRuleBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceQueues), DatabaseObjectSubClass.ServiceQueue),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies), DatabaseObjectSubClass.Assembly),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyFiles), DatabaseObjectSubClass.AssemblyFile),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceBrokerPriorities), DatabaseObjectSubClass.BrokerPriority),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoutes), DatabaseObjectSubClass.Route),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteServiceBindings), DatabaseObjectSubClass.RemoteServiceBinding),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPlanGuides), DatabaseObjectSubClass.PlanGuide),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabasePermissions), DatabaseObjectSubClass.Permission),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes), DatabaseObjectSubClass.AssemblyType),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPartitionFunctions), DatabaseObjectSubClass.PartitionFunction),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPartitionSchemes), DatabaseObjectSubClass.PartitionScheme),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextCatalogs), DatabaseObjectSubClass.FullTextCatalog),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextIndexes), DatabaseObjectSubClass.FullTextIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextStopLists), DatabaseObjectSubClass.FullTextStopList),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAsymmetricKeys), DatabaseObjectSubClass.AsymmetricKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysCertificates), DatabaseObjectSubClass.Certificate),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSymmetricKeys), DatabaseObjectSubClass.SymmetricKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysEventNotifications), DatabaseObjectSubClass.EventNotification),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceMessageTypes), DatabaseObjectSubClass.ServiceMessageType),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServices), DatabaseObjectSubClass.Service),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysServiceContracts), DatabaseObjectSubClass.ServiceContract),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSpatialIndexes), DatabaseObjectSubClass.SpatialIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLSchemaCollections), DatabaseObjectSubClass.XmlSchemaCollection),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysParameters), DatabaseObjectSubClass.Parameter),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDataSpaces), DatabaseObjectSubClass.FileGroup),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes), DatabaseObjectSubClass.Type),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas), DatabaseObjectSubClass.Schema),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoleMembers), DatabaseObjectSubClass.RoleMember),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalDataSources), DatabaseObjectSubClass.ExternalDataSource),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalFileFormats), DatabaseObjectSubClass.ExternalFileFormat),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalTables), DatabaseObjectSubClass.ExternalTable),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteDatabases), DatabaseObjectSubClass.RemoteDatabase),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSecurityPredicates), DatabaseObjectSubClass.SecurityPolicy),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseScopedCredentials), DatabaseObjectSubClass.Credential),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnMasterKeys), DatabaseObjectSubClass.ColumnMasterKey),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnEncryptionKeys), DatabaseObjectSubClass.ColumnEncryptionKey)};
            }
        }

        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList { get { return new SchemaReadObjectType[] {
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables), DatabaseObjectSubClass.Table),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes), DatabaseObjectSubClass.XmlIndex),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints), DatabaseObjectSubClass.PrimaryKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints), DatabaseObjectSubClass.UniqueConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints), DatabaseObjectSubClass.ForeignKeyConstraint),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews), DatabaseObjectSubClass.View),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes), DatabaseObjectSubClass.Type),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas), DatabaseObjectSubClass.Schema),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies), DatabaseObjectSubClass.Assembly),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes), DatabaseObjectSubClass.AssemblyType),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyDMLTriggers), DatabaseObjectSubClass.AssemblyDmlTrigger),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers), DatabaseObjectSubClass.DmlTrigger)};
            }
        }

        protected override bool IsAzure { get { return false; } }

        private void _readSysColumnMasterKeys(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysColumnMasterKey>.ReadObjects(Container, dataReader);
        }

        private void _readSysColumnEncryptionKeys(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysColumnEncryptionKey>.ReadObjects(Container, dataReader);
        }

        private void _readSysDatabaseScopedCredentials(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysDatabaseScopedCredential>.ReadObjects(Container, dataReader);
        }

        private void _readSysRemoteDatabases(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysRemoteDatabase>.ReadObjects(Container, dataReader);
        }

        private void _readSysExternalDataSources(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysExternalDataSource>.ReadObjects(Container, dataReader);
        }

        private void _readSysExternalFileFormats(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysExternalFileFormat>.ReadObjects(Container, dataReader);
        }

        private void _readSysExternalTables(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysExternalTable>.ReadObjects(Container, dataReader);
        }

        private void _readSysSecurityPredicates(IDataReader dataReader, SchemaContainer Container) {
            SchemaObjectReader<SysSecurityPolicy>.ReadObjects(Container, dataReader);
        }

        private void _readSysDatabaseProperties(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }

        private void _readSysSequences(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
        }

        private void _readSysFullTextPropertyLists(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
        }

        private void _readSysDatabases(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
        }

        private void _readSysCollations(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
        }

        private void _readSysLinkedServers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysLinkedServer>.ReadObjects(Container, DataReader);
        }

        private void _readSysServerPrincipals(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysServerPrincipal>.ReadObjects(Container, DataReader);
        }

        private void _readSysSystemStoredProcedures(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserSystemStoredProcedures(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysSystemProcedureParameters(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserSystemProcedureParameters(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        private void _readSysDatabaseUsers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
        }

        private void _readSysDatabaseRoles(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
        }

        private void _readSysApplicationRoles(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
        }

        private void _readSysTables(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }

        private void _readSysExtendedProperties(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
        }

        private void _readSysXMLIndexes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
        }

        private void _readSysSynonyms(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
        }

        private void _readSysStandaloneDefaults(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
        }

        private void _readSysStandaloneRules(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
        }

        private void _readSysPrimaryKeyConstraints(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysCheckConstraints(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysUniqueConstraints(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysDefaultConstraints(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysForeignKeyConstraints(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysStoredProcedures(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyStoredProcedures(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyStoredProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysReplicationFilterProcedures(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysViews(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }

        private void _readSysAggregateFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAggregateFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysScalarFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyScalarFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyScalarFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyTableFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyTableFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysInlineTableFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysTableFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyDMLTriggers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDmlTrigger>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyDDLTriggers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDdlTrigger>.ReadObjects(Container, DataReader);
        }

        private void _readSysDMLTriggers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
        }

        private void _readSysDDLTriggers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserDefinedTypeDefaultBindings(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeDefaultBinding>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserDefinedTypeRuleBindings(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeRuleBinding>.ReadObjects(Container, DataReader);
        }

        private void _readSysColumnDefaultBindings(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnDefaultBinding>.ReadObjects(Container, DataReader);
        }

        private void _readSysColumnRuleBindings(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnRuleBinding>.ReadObjects(Container, DataReader);
        }

        private void _readSysServiceQueues(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceQueue>.ReadObjects(Container, DataReader);
        }

        private void _readSysStatisticsCollections(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }

        private void _readSysIndexes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblies(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyFiles(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
        }

        private void _readSysServiceBrokerPriorities(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysBrokerPriority>.ReadObjects(Container, DataReader);
        }

        private void _readSysRoutes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysRoute>.ReadObjects(Container, DataReader);
        }

        private void _readSysRemoteServiceBindings(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysRemoteServiceBinding>.ReadObjects(Container, DataReader);
        }

        private void _readSysPlanGuides(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
        }

        private void _readSysDatabasePermissions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyUserDefinedTypes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
        }

        private void _readSysPartitionFunctions(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysPartitionSchemes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionScheme>.ReadObjects(Container, DataReader);
        }

        private void _readSysFullTextCatalogs(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextCatalog>.ReadObjects(Container, DataReader);
        }

        private void _readSysFullTextIndexes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextIndex>.ReadObjects(Container, DataReader);
        }

        private void _readSysFullTextStopLists(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextStopList>.ReadObjects(Container, DataReader);
        }

        private void _readSysAsymmetricKeys(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysAsymmetricKey>.ReadObjects(Container, DataReader);
        }

        private void _readSysCertificates(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysCertificate>.ReadObjects(Container, DataReader);
        }

        private void _readSysSymmetricKeys(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSymmetricKey>.ReadObjects(Container, DataReader);
        }

        private void _readSysEventNotifications(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysEventNotification>.ReadObjects(Container, DataReader);
        }

        private void _readSysServiceMessageTypes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceMessageType>.ReadObjects(Container, DataReader);
        }

        private void _readSysServices(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysService>.ReadObjects(Container, DataReader);
        }

        private void _readSysServiceContracts(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceContract>.ReadObjects(Container, DataReader);
        }

        private void _readSysSpatialIndexes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
        }

        private void _readSysXMLSchemaCollections(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
        }

        private void _readSysColumns(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }

        private void _readSysParameters(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }

        private void _readSysDataSpaces(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysFileGroup>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserDefinedTypes(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }

        private void _readSysSchemas(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
        }

        private void _readSysRoleMembers(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }

        private void _readSysExecutableDependencies(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
        }

        private void _readSysExecutableXMLCollectionDependencies(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableXmlCollectionDependency>.ReadObjects(Container, DataReader);
        }

        private void _readSysExecutableColumnDependencies(IDataReader DataReader,SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
        }

        internal SqlServer2016SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode)
                : base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode)
        {
        }

        protected override string ReadSql(ContainerMode mode) {
            switch (mode) {
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    return Resources.SQLServer2016;
                case ContainerMode.Navigation:
                    return Resources.SQLServer2016Navigation;
                case ContainerMode.StorageObjectNavigation:
                    return Resources.SQLServer2016StorageObjectNavigation;
                default:
                    throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Strings.SqlServerSchemaReader_ReadSql_Could_not_return_SQL_for_SQL_Server___0_in_ContainerMode___1_, "2016", mode));
            }
        }

        protected override DatabaseServerVersion ServerVersion { get { return DatabaseServerVersion.SqlServer2016; } }

        protected override void PostProcess(SchemaContainer container)
        {
        }

    }

}
