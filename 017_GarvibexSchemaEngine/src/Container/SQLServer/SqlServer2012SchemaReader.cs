namespace Garvibex.SchemaEngine.Container.SQLServer
{
    using System;
    using System.CodeDom.Compiler;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;

    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Interfaces;
    using Garvibex.SchemaEngine.Properties;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;

    using GarbeNix.Common.Sql;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    class SqlServer2012SchemaReader : SqlServerSchemaReader
    {
        #region Read Delegate Lists

        internal override SchemaReadObjectType[] ComparisonReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[] 
                {
                      new SchemaReadObjectType(_readSysFullTextPropertyLists, DatabaseObjectSubClass.FullTextPropertyList)
                    , new SchemaReadObjectType(_readSysSequences, DatabaseObjectSubClass.Sequence)
                    , new SchemaReadObjectType(_readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty)
                    , new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser)
                    , new SchemaReadObjectType(_readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole)
                    , new SchemaReadObjectType(_readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole)
                    , new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table)
                    , new SchemaReadObjectType(_readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty)
                    , new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex)
                    , new SchemaReadObjectType(_readSysSynonyms, DatabaseObjectSubClass.Synonym)
                    , new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default)
                    , new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule)
                    , new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint)
                    , new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint)
                    , new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint)
                    , new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint)
                    , new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint)
                    , new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure)
                    , new SchemaReadObjectType(_readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure)
                    , new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure)
                    , new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View)
                    , new SchemaReadObjectType(_readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction)
                    , new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction)
                    , new SchemaReadObjectType(_readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction)
                    , new SchemaReadObjectType(_readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction)
                    , new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction)
                    , new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction)
                    , new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger)
                    , new SchemaReadObjectType(_readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger)
                    , new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger)
                    , new SchemaReadObjectType(_readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger)
                    , new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding)
                    , new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding)
                    , new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding)
                    , new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding)
                    , new SchemaReadObjectType(_readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue)
                    , new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics)
                    , new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index)
                    , new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly)
                    , new SchemaReadObjectType(_readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile)
                    , new SchemaReadObjectType(_readSysServiceBrokerPriorities, DatabaseObjectSubClass.BrokerPriority)
                    , new SchemaReadObjectType(_readSysRoutes, DatabaseObjectSubClass.Route)
                    , new SchemaReadObjectType(_readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding)
                    , new SchemaReadObjectType(_readSysPlanGuides, DatabaseObjectSubClass.PlanGuide)
                    , new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission)
                    , new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType)
                    , new SchemaReadObjectType(_readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction)
                    , new SchemaReadObjectType(_readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme)
                    , new SchemaReadObjectType(_readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog)
                    , new SchemaReadObjectType(_readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex)
                    , new SchemaReadObjectType(_readSysFullTextStopLists, DatabaseObjectSubClass.FullTextStopList)
                    , new SchemaReadObjectType(_readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey)
                    , new SchemaReadObjectType(_readSysCertificates, DatabaseObjectSubClass.Certificate)
                    , new SchemaReadObjectType(_readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey)
                    , new SchemaReadObjectType(_readSysEventNotifications, DatabaseObjectSubClass.EventNotification)
                    , new SchemaReadObjectType(_readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType)
                    , new SchemaReadObjectType(_readSysServices, DatabaseObjectSubClass.Service)
                    , new SchemaReadObjectType(_readSysServiceContracts, DatabaseObjectSubClass.ServiceContract)
                    , new SchemaReadObjectType(_readSysSpatialIndexes, DatabaseObjectSubClass.SpatialIndex)
                    , new SchemaReadObjectType(_readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection)
                    , new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column)
                    , new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter)
                    , new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup)
                    , new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type)
                    , new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema)
                    , new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember)
                    , new SchemaReadObjectType(_readSysExecutableDependencies, DatabaseObjectSubClass.ExecutableDependency)
                    , new SchemaReadObjectType(_readSysExecutableXMLCollectionDependencies, DatabaseObjectSubClass.ExecutableXmlCollectionDependency)
                    , new SchemaReadObjectType(_readSysExecutableColumnDependencies, DatabaseObjectSubClass.ExecutableColumnDependency)
                }
                ;
            }
        }

        internal override SchemaReadObjectType[] NavigationReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[] 
                {
                      new SchemaReadObjectType(_readSysFullTextPropertyLists, DatabaseObjectSubClass.FullTextPropertyList)
                    , new SchemaReadObjectType(_readSysSequences, DatabaseObjectSubClass.Sequence)
                    , new SchemaReadObjectType(_readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty)
                    , new SchemaReadObjectType(_readSysDatabases, DatabaseObjectSubClass.DatabaseEntry)
                    , new SchemaReadObjectType(_readSysCollations, DatabaseObjectSubClass.Collation)
                    , new SchemaReadObjectType(_readSysLinkedServers, DatabaseObjectSubClass.LinkedServer)
                    , new SchemaReadObjectType(_readSysServerPrincipals, DatabaseObjectSubClass.ServerPrincipal)
                    , new SchemaReadObjectType(_readSysSystemStoredProcedures, DatabaseObjectSubClass.SystemStoredProcedure)
                    , new SchemaReadObjectType(_readSysUserSystemStoredProcedures, DatabaseObjectSubClass.UserSystemStoredProcedure)
                    , new SchemaReadObjectType(_readSysSystemProcedureParameters, DatabaseObjectSubClass.SystemProcedureParameter)
                    , new SchemaReadObjectType(_readSysUserSystemProcedureParameters, DatabaseObjectSubClass.UserSystemProcedureParameter)
                    , new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser)
                    , new SchemaReadObjectType(_readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole)
                    , new SchemaReadObjectType(_readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole)
                    , new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table)
                    , new SchemaReadObjectType(_readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty)
                    , new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex)
                    , new SchemaReadObjectType(_readSysSynonyms, DatabaseObjectSubClass.Synonym)
                    , new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default)
                    , new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule)
                    , new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint)
                    , new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint)
                    , new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint)
                    , new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint)
                    , new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint)
                    , new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure)
                    , new SchemaReadObjectType(_readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure)
                    , new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure)
                    , new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View)
                    , new SchemaReadObjectType(_readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction)
                    , new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction)
                    , new SchemaReadObjectType(_readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction)
                    , new SchemaReadObjectType(_readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction)
                    , new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction)
                    , new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction)
                    , new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger)
                    , new SchemaReadObjectType(_readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger)
                    , new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger)
                    , new SchemaReadObjectType(_readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger)
                    , new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding)
                    , new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding)
                    , new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding)
                    , new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding)
                    , new SchemaReadObjectType(_readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue)
                    , new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics)
                    , new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index)
                    , new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly)
                    , new SchemaReadObjectType(_readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile)
                    , new SchemaReadObjectType(_readSysServiceBrokerPriorities, DatabaseObjectSubClass.BrokerPriority)
                    , new SchemaReadObjectType(_readSysRoutes, DatabaseObjectSubClass.Route)
                    , new SchemaReadObjectType(_readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding)
                    , new SchemaReadObjectType(_readSysPlanGuides, DatabaseObjectSubClass.PlanGuide)
                    , new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission)
                    , new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType)
                    , new SchemaReadObjectType(_readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction)
                    , new SchemaReadObjectType(_readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme)
                    , new SchemaReadObjectType(_readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog)
                    , new SchemaReadObjectType(_readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex)
                    , new SchemaReadObjectType(_readSysFullTextStopLists, DatabaseObjectSubClass.FullTextStopList)
                    , new SchemaReadObjectType(_readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey)
                    , new SchemaReadObjectType(_readSysCertificates, DatabaseObjectSubClass.Certificate)
                    , new SchemaReadObjectType(_readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey)
                    , new SchemaReadObjectType(_readSysEventNotifications, DatabaseObjectSubClass.EventNotification)
                    , new SchemaReadObjectType(_readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType)
                    , new SchemaReadObjectType(_readSysServices, DatabaseObjectSubClass.Service)
                    , new SchemaReadObjectType(_readSysServiceContracts, DatabaseObjectSubClass.ServiceContract)
                    , new SchemaReadObjectType(_readSysSpatialIndexes, DatabaseObjectSubClass.SpatialIndex)
                    , new SchemaReadObjectType(_readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection)
                    , new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column)
                    , new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter)
                    , new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup)
                    , new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type)
                    , new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema)
                    , new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember)
                }
                ;
            }
        }

        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
        {
            get
            {
                return new SchemaReadObjectType[] 
                {
                      new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table)
                    , new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex)
                    , new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint)
                    , new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint)
                    , new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint)
                    , new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View)
                    , new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics)
                    , new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index)
                    , new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column)
                    , new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type)
                    , new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema)
                    , new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly)
                    , new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType)
                    , new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger)
                    , new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger)
                }
                ;
            }
        }

        #endregion //Read Delegate Lists

        protected override bool IsAzure
        {
            get { return false; }
        }

        #region Read Methods

        void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }

        void _readSysSequences(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
        }

        void _readSysFullTextPropertyLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
        }

        void _readSysDatabases(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
        }

        void _readSysCollations(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
        }

        void _readSysLinkedServers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysLinkedServer>.ReadObjects(Container, DataReader);
        }

        void _readSysServerPrincipals(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServerPrincipal>.ReadObjects(Container, DataReader);
        }

        void _readSysSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        void _readSysUserSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        void _readSysSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        void _readSysUserSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUserSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        void _readSysDatabaseUsers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
        }

        void _readSysDatabaseRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
        }

        void _readSysApplicationRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
        }

        void _readSysTables(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }

        void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
        }

        void _readSysXMLIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
        }

        void _readSysSynonyms(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
        }

        void _readSysStandaloneDefaults(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
        }

        void _readSysStandaloneRules(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
        }

        void _readSysPrimaryKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
        }

        void _readSysCheckConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
        }

        void _readSysUniqueConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
        }

        void _readSysDefaultConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
        }

        void _readSysForeignKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
        }

        void _readSysStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyStoredProcedure>.ReadObjects(Container, DataReader);
        }

        void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }

        void _readSysViews(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }

        void _readSysAggregateFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAggregateFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyScalarFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyTableFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysInlineTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDmlTrigger>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyDdlTrigger>.ReadObjects(Container, DataReader);
        }

        void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
        }

        void _readSysDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
        }

        void _readSysUserDefinedTypeDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeDefaultBinding>.ReadObjects(Container, DataReader);
        }

        void _readSysUserDefinedTypeRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeRuleBinding>.ReadObjects(Container, DataReader);
        }

        void _readSysColumnDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnDefaultBinding>.ReadObjects(Container, DataReader);
        }

        void _readSysColumnRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnRuleBinding>.ReadObjects(Container, DataReader);
        }

        void _readSysServiceQueues(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceQueue>.ReadObjects(Container, DataReader);
        }

        void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }

        void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyFiles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
        }

        void _readSysServiceBrokerPriorities(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysBrokerPriority>.ReadObjects(Container, DataReader);
        }

        void _readSysRoutes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoute>.ReadObjects(Container, DataReader);
        }

        void _readSysRemoteServiceBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRemoteServiceBinding>.ReadObjects(Container, DataReader);
        }

        void _readSysPlanGuides(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
        }

        void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }

        void _readSysAssemblyUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
        }

        void _readSysPartitionFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionFunction>.ReadObjects(Container, DataReader);
        }

        void _readSysPartitionSchemes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPartitionScheme>.ReadObjects(Container, DataReader);
        }

        void _readSysFullTextCatalogs(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextCatalog>.ReadObjects(Container, DataReader);
        }

        void _readSysFullTextIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextIndex>.ReadObjects(Container, DataReader);
        }

        void _readSysFullTextStopLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextStopList>.ReadObjects(Container, DataReader);
        }

        void _readSysAsymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAsymmetricKey>.ReadObjects(Container, DataReader);
        }

        void _readSysCertificates(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCertificate>.ReadObjects(Container, DataReader);
        }

        void _readSysSymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSymmetricKey>.ReadObjects(Container, DataReader);
        }

        void _readSysEventNotifications(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysEventNotification>.ReadObjects(Container, DataReader);
        }

        void _readSysServiceMessageTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceMessageType>.ReadObjects(Container, DataReader);
        }

        void _readSysServices(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysService>.ReadObjects(Container, DataReader);
        }

        void _readSysServiceContracts(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysServiceContract>.ReadObjects(Container, DataReader);
        }

        void _readSysSpatialIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
        }

        void _readSysXMLSchemaCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
        }

        void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }

        void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }

        void _readSysDataSpaces(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFileGroup>.ReadObjects(Container, DataReader);
        }

        void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }

        void _readSysSchemas(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
        }

        void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }

        void _readSysExecutableDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
        }

        void _readSysExecutableXMLCollectionDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableXmlCollectionDependency>.ReadObjects(Container, DataReader);
        }

        void _readSysExecutableColumnDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
        }

        #endregion //Read Methods

        internal SqlServer2012SchemaReader(
              string source
            , string collation
            , string serviceBrokerGuid
            , string serverName
            , string databaseName
            , string defaultSchemaName
            , ContainerMode mode
        )
            : base(
                  source
                , collation
                , serviceBrokerGuid
                , serverName
                , databaseName
                , defaultSchemaName
                , mode
            )
        {
        }

        protected override string ReadSql(ContainerMode mode)
        {
            switch (mode)
            {
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    return Resources.SQLServer2011;
                case ContainerMode.Navigation:
                    return Resources.SQLServer2011Navigation;
                case ContainerMode.StorageObjectNavigation:
                    return Resources.SQLServer2011StorageObjectNavigation;
                default:
                    throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings._, mode));
            }
        }

        protected override DatabaseServerVersion ServerVersion
        {
            get
            {
                return DatabaseServerVersion.SqlServer2012;
            }
        }

        protected override void PostProcess(SchemaContainer container)
        {

        }

    }

}
