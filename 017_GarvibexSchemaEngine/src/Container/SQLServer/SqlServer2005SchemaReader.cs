namespace Garvibex.SchemaEngine.Container.SQLServer
{
	using System;
	using System.Data;
	using System.Reflection;
	using System.Globalization;
	using System.CodeDom.Compiler;
	using System.Xml.Serialization;
	using System.ComponentModel;

	using Garvibex.SchemaEngine;
	using Garvibex.SchemaEngine.Enumerations;
	using Garvibex.SchemaEngine.SchemaElements.Concrete;

	/// <summary>
	/// SQL 2005 schema reader
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	internal class SqlServer2005SchemaReader : SqlServerSchemaReader
	{
		/// <summary>
		/// Standard list of schema objects to read when in Comparison mode
		/// </summary>
		internal override SchemaReadObjectType[] ComparisonReadDelegateList
		{
			get
			{
				return new SchemaReadObjectType[] 
				{ 
					new SchemaReadObjectType(_readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
					new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
					new SchemaReadObjectType(_readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
					new SchemaReadObjectType(_readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
					new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table),
					new SchemaReadObjectType(_readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
					new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
					new SchemaReadObjectType(_readSysSynonyms, DatabaseObjectSubClass.Synonym),
					new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
					new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule),
					new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
					new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
					new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
					new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
					new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
					new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
					new SchemaReadObjectType(_readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure),
					new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
					new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
					new SchemaReadObjectType(_readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction),
					new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
					new SchemaReadObjectType(_readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction),
					new SchemaReadObjectType(_readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction),
					new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
					new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
					new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
					new SchemaReadObjectType(_readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger),
					new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
					new SchemaReadObjectType(_readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger),
					new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
					new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
					new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
					new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
					new SchemaReadObjectType(_readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue),
					new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
					new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
					new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly),
					new SchemaReadObjectType(_readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile),
					new SchemaReadObjectType(_readSysRoutes, DatabaseObjectSubClass.Route),
					new SchemaReadObjectType(_readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding),
					new SchemaReadObjectType(_readSysPlanGuides, DatabaseObjectSubClass.PlanGuide),
					new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
					new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
					new SchemaReadObjectType(_readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction),
					new SchemaReadObjectType(_readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme),
					new SchemaReadObjectType(_readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog),
					new SchemaReadObjectType(_readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex),
					new SchemaReadObjectType(_readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey),
					new SchemaReadObjectType(_readSysCertificates, DatabaseObjectSubClass.Certificate),
					new SchemaReadObjectType(_readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey),
					new SchemaReadObjectType(_readSysEventNotifications, DatabaseObjectSubClass.EventNotification),
					new SchemaReadObjectType(_readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType),
					new SchemaReadObjectType(_readSysServices, DatabaseObjectSubClass.Service),
					new SchemaReadObjectType(_readSysServiceContracts, DatabaseObjectSubClass.ServiceContract),
					new SchemaReadObjectType(_readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection),
					new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
					new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter),
					new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
					new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
					new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema),
					new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember),
					new SchemaReadObjectType(_readSysExecutableDependencies, DatabaseObjectSubClass.ExecutableDependency),
					new SchemaReadObjectType(_readSysExecutableXMLCollectionDependencies, DatabaseObjectSubClass.ExecutableXmlCollectionDependency),
					new SchemaReadObjectType(_readSysExecutableColumnDependencies, DatabaseObjectSubClass.ExecutableColumnDependency),
				};
			}
		}
		
		/// <summary>
		/// Standard list of schema objects to read when in Navigation mode
		/// </summary>
		internal override SchemaReadObjectType[] NavigationReadDelegateList
		{
			get
			{
				return new SchemaReadObjectType[] 
				{ 
					new SchemaReadObjectType(_readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
					new SchemaReadObjectType(_readSysDatabases, DatabaseObjectSubClass.DatabaseEntry),
					new SchemaReadObjectType(_readSysCollations, DatabaseObjectSubClass.Collation),
					new SchemaReadObjectType(_readSysLinkedServers, DatabaseObjectSubClass.LinkedServer),
					new SchemaReadObjectType(_readSysServerPrincipals, DatabaseObjectSubClass.ServerPrincipal),
					new SchemaReadObjectType(_readSysSystemStoredProcedures, DatabaseObjectSubClass.SystemStoredProcedure),
					new SchemaReadObjectType(_readSysUserSystemStoredProcedures, DatabaseObjectSubClass.UserSystemStoredProcedure),
					new SchemaReadObjectType(_readSysSystemProcedureParameters, DatabaseObjectSubClass.SystemProcedureParameter),
					new SchemaReadObjectType(_readSysUserSystemProcedureParameters, DatabaseObjectSubClass.UserSystemProcedureParameter),
					new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
					new SchemaReadObjectType(_readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
					new SchemaReadObjectType(_readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
					new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table),
					new SchemaReadObjectType(_readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
					new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
					new SchemaReadObjectType(_readSysSynonyms, DatabaseObjectSubClass.Synonym),
					new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
					new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule),
					new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
					new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
					new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
					new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
					new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
					new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
					new SchemaReadObjectType(_readSysAssemblyStoredProcedures, DatabaseObjectSubClass.AssemblyStoredProcedure),
					new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
					new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
					new SchemaReadObjectType(_readSysAggregateFunctions, DatabaseObjectSubClass.AggregateFunction),
					new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
					new SchemaReadObjectType(_readSysAssemblyScalarFunctions, DatabaseObjectSubClass.AssemblyScalarFunction),
					new SchemaReadObjectType(_readSysAssemblyTableFunctions, DatabaseObjectSubClass.AssemblyTableFunction),
					new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
					new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
					new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
					new SchemaReadObjectType(_readSysAssemblyDDLTriggers, DatabaseObjectSubClass.AssemblyDdlTrigger),
					new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
					new SchemaReadObjectType(_readSysDDLTriggers, DatabaseObjectSubClass.DdlTrigger),
					new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
					new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
					new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
					new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
					new SchemaReadObjectType(_readSysServiceQueues, DatabaseObjectSubClass.ServiceQueue),
					new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
					new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
					new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly),
					new SchemaReadObjectType(_readSysAssemblyFiles, DatabaseObjectSubClass.AssemblyFile),
					new SchemaReadObjectType(_readSysRoutes, DatabaseObjectSubClass.Route),
					new SchemaReadObjectType(_readSysRemoteServiceBindings, DatabaseObjectSubClass.RemoteServiceBinding),
					new SchemaReadObjectType(_readSysPlanGuides, DatabaseObjectSubClass.PlanGuide),
					new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
					new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
					new SchemaReadObjectType(_readSysPartitionFunctions, DatabaseObjectSubClass.PartitionFunction),
					new SchemaReadObjectType(_readSysPartitionSchemes, DatabaseObjectSubClass.PartitionScheme),
					new SchemaReadObjectType(_readSysFullTextCatalogs, DatabaseObjectSubClass.FullTextCatalog),
					new SchemaReadObjectType(_readSysFullTextIndexes, DatabaseObjectSubClass.FullTextIndex),
					new SchemaReadObjectType(_readSysAsymmetricKeys, DatabaseObjectSubClass.AsymmetricKey),
					new SchemaReadObjectType(_readSysCertificates, DatabaseObjectSubClass.Certificate),
					new SchemaReadObjectType(_readSysSymmetricKeys, DatabaseObjectSubClass.SymmetricKey),
					new SchemaReadObjectType(_readSysEventNotifications, DatabaseObjectSubClass.EventNotification),
					new SchemaReadObjectType(_readSysServiceMessageTypes, DatabaseObjectSubClass.ServiceMessageType),
					new SchemaReadObjectType(_readSysServices, DatabaseObjectSubClass.Service),
					new SchemaReadObjectType(_readSysServiceContracts, DatabaseObjectSubClass.ServiceContract),
					new SchemaReadObjectType(_readSysXMLSchemaCollections, DatabaseObjectSubClass.XmlSchemaCollection),
					new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
					new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter),
					new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
					new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
					new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema),
					new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember),
				};
			}
		}

		/// <summary>
		/// Standard list of schema objects to read when in StorageObjectNavigation mode
		/// </summary>
		internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
		{
			get
			{
				return new SchemaReadObjectType[] 
				{ 
					new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table),
					new SchemaReadObjectType(_readSysXMLIndexes, DatabaseObjectSubClass.XmlIndex),
					new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
					new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
					new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
					new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
					new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
					new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
					new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
					new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
					new SchemaReadObjectType(_readSysSchemas, DatabaseObjectSubClass.Schema),
					new SchemaReadObjectType(_readSysAssemblies, DatabaseObjectSubClass.Assembly),
					new SchemaReadObjectType(_readSysAssemblyUserDefinedTypes, DatabaseObjectSubClass.AssemblyType),
					new SchemaReadObjectType(_readSysAssemblyDMLTriggers, DatabaseObjectSubClass.AssemblyDmlTrigger),
					new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
				};
			}
		}

		/// <summary>
		/// Implementation of IsAzure
		/// </summary>
		protected override bool IsAzure
		{
			get { return false; }
		}
		
		private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
		{
			SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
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

		/// <summary>
		///  Constructor
		/// </summary>
		/// <param name="source">Source name</param>
		/// <param name="collation">Database Collation</param>
		/// <param name="serviceBrokerGuid">Server Guid</param>
		/// <param name="serverName">Server Name</param>
		/// <param name="databaseName">Database Name</param>
		/// <param name="defaultSchemaName">Default Schema Name</param>
		/// <param name="mode">Container Mode</param>
		internal SqlServer2005SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode) : base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode) { }

		/// <summary>
		/// Returns the SQL for this reader
		/// </summary>
		/// <param name="mode">The container mode</param>
		/// <returns>SQL for this reader</returns>
		protected override string ReadSql(ContainerMode mode)
		{
			switch (mode)
			{
				case ContainerMode.Navigation:
				{
					return Properties.Resources.SQLServer2005Navigation;
				}
				case ContainerMode.Comparison:
				case ContainerMode.DatabaseNavigation:
				{
					return Properties.Resources.SQLServer2005;
				}
				case ContainerMode.StorageObjectNavigation:
				{
					return Properties.Resources.SQLServer2005StorageObjectNavigation;
				}
				default:
				{
					throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Properties.Strings.SqlServerSchemaReader_ReadSql_Could_not_return_SQL_for_SQL_Server___0_in_ContainerMode___1_, "2005", mode));
				}
			}
		}

		/// <summary>
		/// Property accessor for DatabaseServerVersion
		/// </summary>
		protected override DatabaseServerVersion ServerVersion
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		/// <summary>
		/// Perform any processing after the read
		/// </summary>
		/// <param name="container">The container</param>
		protected override void PostProcess(SchemaContainer container)
		{
			//nothing to do in SQL 2005
		}
	}
}
