namespace Garvibex.SchemaEngine.Container.SQLServer
{
	using Garvibex.SchemaEngine.Enumerations;
	using Garvibex.SchemaEngine.SchemaElements.Concrete;
	using Properties;
	using SchemaElements;
	using System;
	using System.CodeDom.Compiler;
    using System.Data;
    using System.Globalization;

	[GeneratedCode( "SchemaEngineCodeGenerator", "1" )]
	internal class SqlServer2017SchemaReader : SqlServerSchemaReader
	{
		#region Properties

		internal override SchemaReadObjectType[] ComparisonReadDelegateList
		{
			get
			{
				return new[]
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
						new SchemaReadObjectType(_readSysExecutableDependencies, DatabaseObjectSubClass.ExecutableDependency),
						new SchemaReadObjectType(_readSysExecutableXMLCollectionDependencies, DatabaseObjectSubClass.ExecutableXmlCollectionDependency),
						new SchemaReadObjectType(_readSysExecutableColumnDependencies, DatabaseObjectSubClass.ExecutableColumnDependency),
						new SchemaReadObjectType(_readSysExternalDataSources, DatabaseObjectSubClass.ExternalDataSource),
						new SchemaReadObjectType(_readSysExternalFileFormats, DatabaseObjectSubClass.ExternalFileFormat),
						new SchemaReadObjectType(_readSysExternalTables, DatabaseObjectSubClass.ExternalTable),
						new SchemaReadObjectType(_readSysRemoteDatabases, DatabaseObjectSubClass.RemoteDatabase),
						new SchemaReadObjectType(_readSysSecurityPredicates, DatabaseObjectSubClass.SecurityPolicy),
						new SchemaReadObjectType(_readSysDatabaseScopedCredentials, DatabaseObjectSubClass.Credential),
						new SchemaReadObjectType(_readSysColumnMasterKeys, DatabaseObjectSubClass.ColumnMasterKey),
						new SchemaReadObjectType(_readSysColumnEncryptionKeys, DatabaseObjectSubClass.ColumnEncryptionKey)
						};
			}
		}

		internal override SchemaReadObjectType[] NavigationReadDelegateList
		{
			get
			{
				return new[]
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
						new SchemaReadObjectType(this._readSysRoleMembers, DatabaseObjectSubClass.RoleMember),
						new SchemaReadObjectType(_readSysExternalDataSources, DatabaseObjectSubClass.ExternalDataSource),
						new SchemaReadObjectType(_readSysExternalFileFormats, DatabaseObjectSubClass.ExternalFileFormat),
						new SchemaReadObjectType(_readSysExternalTables, DatabaseObjectSubClass.ExternalTable),
						new SchemaReadObjectType(_readSysRemoteDatabases, DatabaseObjectSubClass.RemoteDatabase),
						new SchemaReadObjectType(_readSysSecurityPredicates, DatabaseObjectSubClass.SecurityPolicy),
						new SchemaReadObjectType(_readSysDatabaseScopedCredentials, DatabaseObjectSubClass.Credential),
						new SchemaReadObjectType(_readSysColumnMasterKeys, DatabaseObjectSubClass.ColumnMasterKey),
						new SchemaReadObjectType(_readSysColumnEncryptionKeys, DatabaseObjectSubClass.ColumnEncryptionKey)
						};
			}
		}

		internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
		{
			get
			{
				return new[]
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

		#endregion

		#region Methods

		private void _readSysColumnMasterKeys(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysColumnMasterKey>.ReadObjects(Container, dataReader);
		}

		private void _readSysColumnEncryptionKeys(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysColumnEncryptionKey>.ReadObjects(Container, dataReader);
		}

		private void _readSysDatabaseScopedCredentials(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseScopedCredential>.ReadObjects(Container, dataReader);
		}

		private void _readSysRemoteDatabases(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysRemoteDatabase>.ReadObjects(Container, dataReader);
		}

		private void _readSysExternalDataSources(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExternalDataSource>.ReadObjects(Container, dataReader);
		}

		private void _readSysExternalFileFormats(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExternalFileFormat>.ReadObjects(Container, dataReader);
		}

		private void _readSysExternalTables(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExternalTable>.ReadObjects(Container, dataReader);
		}

		private void _readSysSecurityPredicates(IDataReader dataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSecurityPolicy>.ReadObjects(Container, dataReader);
		}

		#region SQLServer2017SchemaReader Delegates

		private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
		}

		private void _readSysSequences(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
		}

		private void _readSysFullTextPropertyLists(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
		}

		private void _readSysDatabases(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
		}

		private void _readSysCollations(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
		}

		private void _readSysLinkedServers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysLinkedServer>.ReadObjects(Container, DataReader);
		}

		private void _readSysServerPrincipals(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysServerPrincipal>.ReadObjects(Container, DataReader);
		}

		private void _readSysSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
		}

		private void _readSysUserSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysUserSystemStoredProcedure>.ReadObjects(Container, DataReader);
		}

		private void _readSysSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
		}

		private void _readSysUserSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysUserSystemProcedureParameter>.ReadObjects(Container, DataReader);
		}

		private void _readSysDatabaseUsers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
		}

		private void _readSysDatabaseRoles(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
		}

		private void _readSysApplicationRoles(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
		}

		private void _readSysTables(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
		}

		private void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
		}

		private void _readSysXMLIndexes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
		}

		private void _readSysSynonyms(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
		}

		private void _readSysStandaloneDefaults(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
		}

		private void _readSysStandaloneRules(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
		}

		private void _readSysPrimaryKeyConstraints(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
		}

		private void _readSysCheckConstraints(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
		}

		private void _readSysUniqueConstraints(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
		}

		private void _readSysDefaultConstraints(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
		}

		private void _readSysForeignKeyConstraints(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
		}

		private void _readSysStoredProcedures(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyStoredProcedures(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyStoredProcedure>.ReadObjects(Container, DataReader);
		}

		private void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
		}

		private void _readSysViews(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
		}

		private void _readSysAggregateFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAggregateFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysScalarFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyScalarFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyScalarFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyTableFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyTableFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysInlineTableFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysTableFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyDMLTriggers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyDmlTrigger>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyDDLTriggers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyDdlTrigger>.ReadObjects(Container, DataReader);
		}

		private void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
		}

		private void _readSysDDLTriggers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
		}

		private void _readSysUserDefinedTypeDefaultBindings(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysTypeDefaultBinding>.ReadObjects(Container, DataReader);
		}

		private void _readSysUserDefinedTypeRuleBindings(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysTypeRuleBinding>.ReadObjects(Container, DataReader);
		}

		private void _readSysColumnDefaultBindings(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysColumnDefaultBinding>.ReadObjects(Container, DataReader);
		}

		private void _readSysColumnRuleBindings(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysColumnRuleBinding>.ReadObjects(Container, DataReader);
		}

		private void _readSysServiceQueues(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysServiceQueue>.ReadObjects(Container, DataReader);
		}

		private void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
		}

		private void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblies(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyFiles(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
		}

		private void _readSysServiceBrokerPriorities(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysBrokerPriority>.ReadObjects(Container, DataReader);
		}

		private void _readSysRoutes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysRoute>.ReadObjects(Container, DataReader);
		}

		private void _readSysRemoteServiceBindings(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysRemoteServiceBinding>.ReadObjects(Container, DataReader);
		}

		private void _readSysPlanGuides(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
		}

		private void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
		}

		private void _readSysAssemblyUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
		}

		private void _readSysPartitionFunctions(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysPartitionFunction>.ReadObjects(Container, DataReader);
		}

		private void _readSysPartitionSchemes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysPartitionScheme>.ReadObjects(Container, DataReader);
		}

		private void _readSysFullTextCatalogs(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysFullTextCatalog>.ReadObjects(Container, DataReader);
		}

		private void _readSysFullTextIndexes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysFullTextIndex>.ReadObjects(Container, DataReader);
		}

		private void _readSysFullTextStopLists(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysFullTextStopList>.ReadObjects(Container, DataReader);
		}

		private void _readSysAsymmetricKeys(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysAsymmetricKey>.ReadObjects(Container, DataReader);
		}

		private void _readSysCertificates(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysCertificate>.ReadObjects(Container, DataReader);
		}

		private void _readSysSymmetricKeys(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSymmetricKey>.ReadObjects(Container, DataReader);
		}

		private void _readSysEventNotifications(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysEventNotification>.ReadObjects(Container, DataReader);
		}

		private void _readSysServiceMessageTypes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysServiceMessageType>.ReadObjects(Container, DataReader);
		}

		private void _readSysServices(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysService>.ReadObjects(Container, DataReader);
		}

		private void _readSysServiceContracts(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysServiceContract>.ReadObjects(Container, DataReader);
		}

		private void _readSysSpatialIndexes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
		}

		private void _readSysXMLSchemaCollections(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
		}

		private void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
		}

		private void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
		}

		private void _readSysDataSpaces(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysFileGroup>.ReadObjects(Container, DataReader);
		}

		private void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
		}

		private void _readSysSchemas(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
		}

		private void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
		}

		private void _readSysExecutableDependencies(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
		}

		private void _readSysExecutableXMLCollectionDependencies(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExecutableXmlCollectionDependency>.ReadObjects(Container, DataReader);
		}

		private void _readSysExecutableColumnDependencies(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
		}

		#endregion

		protected override string ReadSql(ContainerMode mode)
		{
			switch (mode)
			{
				case ContainerMode.Comparison:
				case ContainerMode.DatabaseNavigation:
					return Garvibex.SchemaEngine.Properties.Resources.SQLServer2016;
				case ContainerMode.Navigation:
					return Garvibex.SchemaEngine.Properties.Resources.SQLServer2016Navigation;
				case ContainerMode.StorageObjectNavigation:
					return Garvibex.SchemaEngine.Properties.Resources.SQLServer2016StorageObjectNavigation;
				default:
					throw new ArgumentException(string.Format(CultureInfo.CurrentCulture,
					                                          Strings.SqlServerSchemaReader_ReadSql_Could_not_return_SQL_for_SQL_Server___0_in_ContainerMode___1_,
					                                          "2016",
					                                          mode));
			}
		}

		protected override DatabaseServerVersion ServerVersion
		{
			get
			{
				return DatabaseServerVersion.SqlServer2017;
			}
		}

		protected override bool IsAzure
		{
			get
			{
				return false;
			}
		}

		#region Constructor

		internal SqlServer2017SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode)
			: base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode)
		{
		}

		#endregion

		protected override void PostProcess(SchemaContainer container)
		{
		}

		#endregion
	}
}
