namespace Garvibex.SchemaEngine.Container.SQLServer
{
    using System;
    using System.Data;

    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;

    /// <summary>
    /// This object works against a SQL Server 2014 instance. Some features like Azure are disabled.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    internal class SqlServer2014SchemaReader : SqlServerSchemaReader
    {
        /// <summary>
        /// Returns an ordered list of methods to comparison objects from the raw schema.
        /// </summary>
        internal override SchemaReadObjectType[] ComparisonReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[]
                {
new SchemaReadObjectType(this._readSysFullTextPropertyLists, DatabaseObjectSubClass.FullTextPropertyList),
new SchemaReadObjectType(this._readSysSequences, DatabaseObjectSubClass.Sequence),
new SchemaReadObjectType(this._readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
new SchemaReadObjectType(this._readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
new SchemaReadObjectType(this._readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
new SchemaReadObjectType(this._readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
new SchemaReadObjectType(this._readSysTables, DatabaseObjectSubClass.Table),
new SchemaReadObjectType(this._readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
new SchemaReadObjectType(this._readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
new SchemaReadObjectType(this._readSysSynonyms, DatabaseObjectSubClass.Synonym),
new SchemaReadObjectType(this._readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
new SchemaReadObjectType(this._readSysStandaloneRules, DatabaseObjectSubClass.Rule),
new SchemaReadObjectType(this._readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
new SchemaReadObjectType(this._readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
new SchemaReadObjectType(this._readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
new SchemaReadObjectType(this._readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
new SchemaReadObjectType(this._readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
new SchemaReadObjectType(this._readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
new SchemaReadObjectType(this._readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure),
new SchemaReadObjectType(this._readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
new SchemaReadObjectType(this._readSysViews, DatabaseObjectSubClass.View),
new SchemaReadObjectType(this._readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction),
new SchemaReadObjectType(this._readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
new SchemaReadObjectType(this._readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction),
new SchemaReadObjectType(this._readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction),
new SchemaReadObjectType(this._readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
new SchemaReadObjectType(this._readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
new SchemaReadObjectType(this._readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
new SchemaReadObjectType(this._readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger),
new SchemaReadObjectType(this._readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
new SchemaReadObjectType(this._readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger),
new SchemaReadObjectType(this._readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
new SchemaReadObjectType(this._readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
new SchemaReadObjectType(this._readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
new SchemaReadObjectType(this._readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
new SchemaReadObjectType(this._readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue),
new SchemaReadObjectType(this._readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
new SchemaReadObjectType(this._readSysIndexes, DatabaseObjectSubClass.Index),
new SchemaReadObjectType(this._readSysAssemblies, DatabaseObjectSubClass.Assembly),
new SchemaReadObjectType(this._readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile),
new SchemaReadObjectType(this._readSysServiceBrokerPriorities, DatabaseObjectSubClass.BrokerPriority),
new SchemaReadObjectType(this._readSysRoutes, DatabaseObjectSubClass.Route),
new SchemaReadObjectType(this._readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding),
new SchemaReadObjectType(this._readSysPlanGuides, DatabaseObjectSubClass.PlanGuide),
new SchemaReadObjectType(this._readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
new SchemaReadObjectType(this._readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
new SchemaReadObjectType(this._readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction),
new SchemaReadObjectType(this._readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme),
new SchemaReadObjectType(this._readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog),
new SchemaReadObjectType(this._readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex),
new SchemaReadObjectType(this._readSysFullTextStopLists, DatabaseObjectSubClass.FullTextStopList),
new SchemaReadObjectType(this._readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey),
new SchemaReadObjectType(this._readSysCertificates, DatabaseObjectSubClass.Certificate),
new SchemaReadObjectType(this._readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey),
new SchemaReadObjectType(this._readSysEventNotifications, DatabaseObjectSubClass.EventNotification),
new SchemaReadObjectType(this._readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType),
new SchemaReadObjectType(this._readSysServices, DatabaseObjectSubClass.Service),
new SchemaReadObjectType(this._readSysServiceContracts, DatabaseObjectSubClass.ServiceContract),
new SchemaReadObjectType(this._readSysSpatialIndexes, DatabaseObjectSubClass.SpatialIndex),
new SchemaReadObjectType(this._readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection),
new SchemaReadObjectType(this._readSysColumns, DatabaseObjectSubClass.Column),
new SchemaReadObjectType(this._readSysParameters, DatabaseObjectSubClass.Parameter),
new SchemaReadObjectType(this._readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
new SchemaReadObjectType(this._readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
new SchemaReadObjectType(this._readSysSchemas, DatabaseObjectSubClass.Schema),
new SchemaReadObjectType(this._readSysRoleMembers, DatabaseObjectSubClass.RoleMember),
new SchemaReadObjectType(this._readSysExecutableDependencies, DatabaseObjectSubClass.ExecutableDependency),
new SchemaReadObjectType(this._readSysExecutableXMLCollectionDependencies, DatabaseObjectSubClass.ExecutableXmlCollectionDependency),
new SchemaReadObjectType(this._readSysExecutableColumnDependencies, DatabaseObjectSubClass.ExecutableColumnDependency)
                };
            }
        }

        /// <summary>
        /// Returns an ordered list of methods to build schema navigation QuickList from the raw schema.
        /// </summary>
        internal override SchemaReadObjectType[] NavigationReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[]
                {
new SchemaReadObjectType(this._readSysFullTextPropertyLists, DatabaseObjectSubClass.FullTextPropertyList),
new SchemaReadObjectType(this._readSysSequences, DatabaseObjectSubClass.Sequence),
new SchemaReadObjectType(this._readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
new SchemaReadObjectType(this._readSysDatabases, DatabaseObjectSubClass.DatabaseEntry),
new SchemaReadObjectType(this._readSysCollations, DatabaseObjectSubClass.Collation),
new SchemaReadObjectType(this._readSysLinkedServers, DatabaseObjectSubClass.LinkedServer),
new SchemaReadObjectType(this._readSysServerPrincipals, DatabaseObjectSubClass.ServerPrincipal),
new SchemaReadObjectType(this._readSysSystemStoredProcedures, DatabaseObjectSubClass.SystemStoredProcedure),
new SchemaReadObjectType(this._readSysUserSystemStoredProcedures, DatabaseObjectSubClass.UserSystemStoredProcedure),
new SchemaReadObjectType(this._readSysSystemProcedureParameters, DatabaseObjectSubClass.SystemProcedureParameter),
new SchemaReadObjectType(this._readSysUserSystemProcedureParameters, DatabaseObjectSubClass.UserSystemProcedureParameter),
new SchemaReadObjectType(this._readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
new SchemaReadObjectType(this._readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
new SchemaReadObjectType(this._readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
new SchemaReadObjectType(this._readSysTables, DatabaseObjectSubClass.Table),
new SchemaReadObjectType(this._readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
new SchemaReadObjectType(this._readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
new SchemaReadObjectType(this._readSysSynonyms, DatabaseObjectSubClass.Synonym),
new SchemaReadObjectType(this._readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
new SchemaReadObjectType(this._readSysStandaloneRules, DatabaseObjectSubClass.Rule),
new SchemaReadObjectType(this._readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
new SchemaReadObjectType(this._readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
new SchemaReadObjectType(this._readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
new SchemaReadObjectType(this._readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
new SchemaReadObjectType(this._readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
new SchemaReadObjectType(this._readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
new SchemaReadObjectType(this._readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure),
new SchemaReadObjectType(this._readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
new SchemaReadObjectType(this._readSysViews, DatabaseObjectSubClass.View),
new SchemaReadObjectType(this._readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction),
new SchemaReadObjectType(this._readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
new SchemaReadObjectType(this._readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction),
new SchemaReadObjectType(this._readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction),
new SchemaReadObjectType(this._readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
new SchemaReadObjectType(this._readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
new SchemaReadObjectType(this._readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
new SchemaReadObjectType(this._readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger),
new SchemaReadObjectType(this._readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
new SchemaReadObjectType(this._readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger),
new SchemaReadObjectType(this._readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
new SchemaReadObjectType(this._readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
new SchemaReadObjectType(this._readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
new SchemaReadObjectType(this._readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
new SchemaReadObjectType(this._readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue),
new SchemaReadObjectType(this._readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
new SchemaReadObjectType(this._readSysIndexes, DatabaseObjectSubClass.Index),
new SchemaReadObjectType(this._readSysAssemblies, DatabaseObjectSubClass.Assembly),
new SchemaReadObjectType(this._readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile),
new SchemaReadObjectType(this._readSysServiceBrokerPriorities, DatabaseObjectSubClass.BrokerPriority),
new SchemaReadObjectType(this._readSysRoutes, DatabaseObjectSubClass.Route),
new SchemaReadObjectType(this._readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding),
new SchemaReadObjectType(this._readSysPlanGuides, DatabaseObjectSubClass.PlanGuide),
new SchemaReadObjectType(this._readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
new SchemaReadObjectType(this._readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
new SchemaReadObjectType(this._readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction),
new SchemaReadObjectType(this._readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme),
new SchemaReadObjectType(this._readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog),
new SchemaReadObjectType(this._readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex),
new SchemaReadObjectType(this._readSysFullTextStopLists, DatabaseObjectSubClass.FullTextStopList),
new SchemaReadObjectType(this._readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey),
new SchemaReadObjectType(this._readSysCertificates, DatabaseObjectSubClass.Certificate),
new SchemaReadObjectType(this._readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey),
new SchemaReadObjectType(this._readSysEventNotifications, DatabaseObjectSubClass.EventNotification),
new SchemaReadObjectType(this._readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType),
new SchemaReadObjectType(this._readSysServices, DatabaseObjectSubClass.Service),
new SchemaReadObjectType(this._readSysServiceContracts, DatabaseObjectSubClass.ServiceContract),
new SchemaReadObjectType(this._readSysSpatialIndexes, DatabaseObjectSubClass.SpatialIndex),
new SchemaReadObjectType(this._readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection),
new SchemaReadObjectType(this._readSysColumns, DatabaseObjectSubClass.Column),
new SchemaReadObjectType(this._readSysParameters, DatabaseObjectSubClass.Parameter),
new SchemaReadObjectType(this._readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
new SchemaReadObjectType(this._readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
new SchemaReadObjectType(this._readSysSchemas, DatabaseObjectSubClass.Schema),
new SchemaReadObjectType(this._readSysRoleMembers, DatabaseObjectSubClass.RoleMember)
                };
            }
        }

        /// <summary>
        /// Returns an ordered list of methods to build storage object navigation QuickList from the raw schema.
        /// </summary>
        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[]
                {
new SchemaReadObjectType(this._readSysTables, DatabaseObjectSubClass.Table),
new SchemaReadObjectType(this._readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
new SchemaReadObjectType(this._readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
new SchemaReadObjectType(this._readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
new SchemaReadObjectType(this._readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
new SchemaReadObjectType(this._readSysViews, DatabaseObjectSubClass.View),
new SchemaReadObjectType(this._readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
new SchemaReadObjectType(this._readSysIndexes, DatabaseObjectSubClass.Index),
new SchemaReadObjectType(this._readSysColumns, DatabaseObjectSubClass.Column),
new SchemaReadObjectType(this._readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
new SchemaReadObjectType(this._readSysSchemas, DatabaseObjectSubClass.Schema),
new SchemaReadObjectType(this._readSysAssemblies, DatabaseObjectSubClass.Assembly),
new SchemaReadObjectType(this._readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
new SchemaReadObjectType(this._readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
new SchemaReadObjectType(this._readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger)
                };
            }
        }

        /// <summary>
        /// Indicates if this is an azure db containder.
        /// </summary>
        protected override bool IsAzure
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Reads sys.database_properties.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.sequences.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSequences(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.fulltext_property_lists.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysFullTextPropertyLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads database entries.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDatabases(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.fn_helpcollations.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysCollations(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.servers.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysLinkedServers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysLinkedServer>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads server principals.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServerPrincipals(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServerPrincipal>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.all_objects where type = S.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = PC.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUserSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.parameters where is_master = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.parameters where is_master = 1.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUserSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.datbase_principals where type = S.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDatabaseUsers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.datbase_principals where type = R.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDatabaseRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.datbase_principals where type = A.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysApplicationRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.tables where is_external = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysTables(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.extended_properties.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.xml_indexes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysXMLIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.synonyms.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSynonyms(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.default_constraints where is_system_named = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysStandaloneDefaults(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads standalone rules.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysStandaloneRules(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.primary_key_constraints where is_system_named = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysPrimaryKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.check_constraints where is_system_named = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysCheckConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.unique_constraints where is_system_named = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUniqueConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.default_constraints where is_system_named = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDefaultConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.foreign_key_constraints.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysForeignKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = P.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.assemble_modules where type = PC.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyStoredProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = RF.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.views where is_date_correlation_view = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysViews(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = AF.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAggregateFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAggregateFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = FN.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = FS.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyScalarFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = FT.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyTableFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = IF.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysInlineTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = TF.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = TA.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDmlTrigger>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.triggers where parent_class_desc = DATABASE.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDdlTrigger>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.objects where type = TR.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.triggers where parent_class_desc = DATABASE.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.types where user_type_id = system_type_id.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUserDefinedTypeDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeDefaultBinding>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.types where user_type_id = system_type_id.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUserDefinedTypeRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeRuleBinding>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.columns.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysColumnDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnDefaultBinding>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.columns.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysColumnRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnRuleBinding>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.service_queues.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServiceQueues(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceQueue>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.stats where stats_colid >= 1.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.indexes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.assemblies.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.assembly_files.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyFiles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.conversation_priorities.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServiceBrokerPriorities(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysBrokerPriority>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.routes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysRoutes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoute>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.remote_service_bindings.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysRemoteServiceBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRemoteServiceBinding>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.plan_guides.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysPlanGuides(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.database_permissions.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.assembly_types.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAssemblyUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.partition_functions.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysPartitionFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.partition_schemes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysPartitionSchemes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionScheme>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.fulltext_catalogs.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysFullTextCatalogs(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextCatalog>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.fulltext_indexes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysFullTextIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.fulltext_stoplists.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysFullTextStopLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextStopList>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.asymmetric_keys.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysAsymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAsymmetricKey>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.certificates where pvt_key_encryption_type = MK or pvt_key_encryption_type = PW.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysCertificates(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCertificate>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.symmetric_keys.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSymmetricKey>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.event_notifications.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysEventNotifications(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysEventNotification>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.service_message_types.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServiceMessageTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceMessageType>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.services.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServices(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysService>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.service_contracts.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysServiceContracts(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceContract>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.spatial_indexes.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSpatialIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.xml_schema_collections.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysXMLSchemaCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.columns.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.parameters where is_master = 0.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.filegroups.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysDataSpaces(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFileGroup>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.types where user_type_id > 256.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.schemas.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysSchemas(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads role members.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.sql_expression_dependencies for Procedures, Functions, Views, Triggers.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysExecutableDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.sql_dependencies for Procedures, Functions, Views, Triggers.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysExecutableXMLCollectionDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableXmlCollectionDependency>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reads sys.sql_expression_dependencies for Execution Dependencies.
        /// <param name="DataReader">Data reader.</param>
        /// <param name="Container">Container containing schema.</param>
        /// </summary>
        private void _readSysExecutableColumnDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Creates an instance of the sql server schema reader for the passed parameters.
        /// </summary>
        /// <param name="source">The source of the connection.</param>
        /// <param name="collation">The db collation.</param>
        /// <param name="serviceBrokerGuid">The guid of the service broker of the db.</param>
        /// <param name="serverName">The server name of the db.</param>
        /// <param name="databaseName">The db name of the db.</param>
        /// <param name="defaultSchemaName">The default schema name of the db.</param>
        /// <param name="mode">Indicates the mode that the container is in.</param>
        internal SqlServer2014SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode) : base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode)
        {
        }

        /// <summary>
        /// Accepts the mode and returns sql for the mode for the appropriate version of sql server.
        /// </summary>
        /// <param name="mode">The mode for the container.</param>
        /// <returns>The sql for the container read.</returns>
        protected override string ReadSql(ContainerMode mode)
        {
            switch (mode)
            {
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    return Properties.Resources.SQLServer2014;
                case ContainerMode.Navigation:
                    return Properties.Resources.SQLServer2014Navigation;
                case ContainerMode.StorageObjectNavigation:
                    return Properties.Resources.SQLServer2014StorageObjectNavigation;
                default:
                    throw new ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SqlServerSchemaReader_ReadSql_Could_not_return_SQL_for_SQL_Server___0_in_ContainerMode___1_, "2014", mode));
            }
        }

        /// <summary>
        /// Returns the appropriate server version.
        /// </summary>
        protected override DatabaseServerVersion ServerVersion
        {
            get
            {
                return DatabaseServerVersion.SqlServer2014;
            }
        }

        /// <summary>
        /// Does any post processing that may be required to fix up the container object graph.
        /// </summary>
        /// <param name="container">The container in question.</param>
        protected override void PostProcess(SchemaContainer container)
        {
        }
    }
}
