/*
 * Supplies the Azure SQL Database variant of a SqlServerSchemaReader. It picks the embedded SQL
 * script for a ContainerMode and lists, for each read mode, which reader method handles each
 * DatabaseObjectSubClass. Three list properties build fresh arrays of SchemaReadObjectType
 * entries, each pairing an ObjectReadDelegate with a subclass tag. The comparison and navigation
 * lists overlap heavily, while the storage-object list holds only tables and the objects that hang
 * off them. Every private reader method is a one-line forward to
 * SchemaObjectReader<T>.ReadObjects, where T names the element type to build. The IsAzure,
 * ServerVersion and PostProcess overrides fix this reader to Azure, SqlServer2016 and no post-read
 * work.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;

using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// Class is to read Azure SQL Database (2016 level metadata).
    /// </summary>
    internal class Azure2016SchemaReader : SqlServerSchemaReader
    {
        /// <summary>
        /// delegate list used for comparison reads.
        /// </summary>
        /// <value><c>Delegate List</c>.</value>
        internal override SchemaReadObjectType[] ComparisonReadDelegateList
        {
            // Builds a new array and new delegates on every access, so each caller gets its own
            // entries; changing the returned array has no effect on the next read of this
            // property.
            get
            {
                // Differs from NavigationReadDelegateList in two ways: it has no entries for
                // databases, collations, system stored procedures or system procedure parameters,
                // and it is the only list here with the three executable dependency readers
                // (plain, XML collection and column). A reader method with no entry in a list is
                // never dispatched through that list, so adding an object type means deciding
                // which of the three lists must carry it.
                return new SchemaReadObjectType[] {
                    
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextPropertyLists),DatabaseObjectSubClass.FullTextPropertyList),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSequences),DatabaseObjectSubClass.Sequence),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseProperties),DatabaseObjectSubClass.DatabaseProperty),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseUsers),DatabaseObjectSubClass.DatabaseUser),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseRoles),DatabaseObjectSubClass.DatabaseRole),
                        new SchemaReadObjectType(new ObjectReadDelegate(_readSysApplicationRoles),DatabaseObjectSubClass.ApplicationRole),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables),DatabaseObjectSubClass.Table),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExtendedProperties),DatabaseObjectSubClass.ExtendedProperty),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes),DatabaseObjectSubClass.XmlIndex),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSynonyms),DatabaseObjectSubClass.Synonym),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneDefaults),DatabaseObjectSubClass.Default),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneRules),DatabaseObjectSubClass.Rule),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints),DatabaseObjectSubClass.PrimaryKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysCheckConstraints),DatabaseObjectSubClass.CheckConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints),DatabaseObjectSubClass.UniqueConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDefaultConstraints),DatabaseObjectSubClass.DefaultConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints),DatabaseObjectSubClass.ForeignKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStoredProcedures),DatabaseObjectSubClass.StoredProcedure),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysReplicationFilterProcedures),DatabaseObjectSubClass.ReplicationFilterProcedure),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews),DatabaseObjectSubClass.View),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysScalarFunctions),DatabaseObjectSubClass.ScalarFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysInlineTableFunctions),DatabaseObjectSubClass.InlineTableFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysTableFunctions),DatabaseObjectSubClass.TableFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers),DatabaseObjectSubClass.DmlTrigger),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDDLTriggers),DatabaseObjectSubClass.DdlTrigger),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeDefaultBindings),DatabaseObjectSubClass.TypeDefaultBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeRuleBindings),DatabaseObjectSubClass.TypeRuleBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnDefaultBindings), DatabaseObjectSubClass.ColumnDefaultBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnRuleBindings), DatabaseObjectSubClass.ColumnRuleBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysPlanGuides), DatabaseObjectSubClass.PlanGuide),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabasePermissions), DatabaseObjectSubClass.Permission),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextCatalogs), DatabaseObjectSubClass.FullTextCatalog),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextIndexes), DatabaseObjectSubClass.FullTextIndex),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextStopLists),DatabaseObjectSubClass.FullTextStopList),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAsymmetricKeys), DatabaseObjectSubClass.AsymmetricKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysCertificates), DatabaseObjectSubClass.Certificate),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSymmetricKeys), DatabaseObjectSubClass.SymmetricKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSpatialIndexes), DatabaseObjectSubClass.SpatialIndex), 
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLSchemaCollections), DatabaseObjectSubClass.XmlSchemaCollection),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysParameters), DatabaseObjectSubClass.Parameter),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes),DatabaseObjectSubClass.Type),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas),DatabaseObjectSubClass.Schema),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoleMembers),DatabaseObjectSubClass.RoleMember),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableDependencies),DatabaseObjectSubClass.ExecutableDependency),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableXMLCollectionDependencies),DatabaseObjectSubClass.ExecutableXmlCollectionDependency),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExecutableColumnDependencies),DatabaseObjectSubClass.ExecutableColumnDependency),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalDataSources),DatabaseObjectSubClass.ExternalDataSource),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalFileFormats),DatabaseObjectSubClass.ExternalFileFormat),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalTables),DatabaseObjectSubClass.ExternalTable),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteDatabases),DatabaseObjectSubClass.RemoteDatabase),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSecurityPredicates),DatabaseObjectSubClass.SecurityPolicy),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseScopedCredentials),DatabaseObjectSubClass.Credential),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnMasterKeys),DatabaseObjectSubClass.ColumnMasterKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnEncryptionKeys),DatabaseObjectSubClass.ColumnEncryptionKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes),DatabaseObjectSubClass.AssemblyType),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies),DatabaseObjectSubClass.Assembly),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyFiles),DatabaseObjectSubClass.AssemblyFile)
               };
            }
        }

        /// <summary>
        /// delegate list used for normal read
        /// </summary>
        /// <value><c>Delegate List</c>.</value>
        internal override SchemaReadObjectType[] NavigationReadDelegateList
        {
            // Like the comparison list, this getter allocates a fresh array on each call; nothing
            // is cached between reads.
            get
            {
                // On top of the shared entries, this list adds DatabaseEntry, Collation,
                // SystemStoredProcedure and SystemProcedureParameter readers near the top, and it
                // leaves out the executable dependency readers that only the comparison list
                // carries. All other entries keep the same relative order as in the comparison
                // list, which keeps the differences between the two easy to spot when editing
                // either one.
                return new SchemaReadObjectType[] {
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextPropertyLists),DatabaseObjectSubClass.FullTextPropertyList),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSequences),DatabaseObjectSubClass.Sequence),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseProperties),DatabaseObjectSubClass.DatabaseProperty),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabases),DatabaseObjectSubClass.DatabaseEntry),
                    // this is not included in the comparison container. I handle it server side separately because it is a large amount of data and is almost never recreated - there is no point in diffing it
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysCollations),DatabaseObjectSubClass.Collation),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSystemStoredProcedures),DatabaseObjectSubClass.SystemStoredProcedure),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSystemProcedureParameters),DatabaseObjectSubClass.SystemProcedureParameter),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseUsers),DatabaseObjectSubClass.DatabaseUser),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseRoles),DatabaseObjectSubClass.DatabaseRole),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysApplicationRoles),DatabaseObjectSubClass.ApplicationRole),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables),DatabaseObjectSubClass.Table),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExtendedProperties),DatabaseObjectSubClass.ExtendedProperty),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes),DatabaseObjectSubClass.XmlIndex),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSynonyms),DatabaseObjectSubClass.Synonym),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneDefaults),DatabaseObjectSubClass.Default),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStandaloneRules),DatabaseObjectSubClass.Rule),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints),DatabaseObjectSubClass.PrimaryKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysCheckConstraints),DatabaseObjectSubClass.CheckConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints),DatabaseObjectSubClass.UniqueConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDefaultConstraints),DatabaseObjectSubClass.DefaultConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints),DatabaseObjectSubClass.ForeignKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStoredProcedures),DatabaseObjectSubClass.StoredProcedure),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysReplicationFilterProcedures),DatabaseObjectSubClass.ReplicationFilterProcedure),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews),DatabaseObjectSubClass.View),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysScalarFunctions),DatabaseObjectSubClass.ScalarFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysInlineTableFunctions),DatabaseObjectSubClass.InlineTableFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysTableFunctions),DatabaseObjectSubClass.TableFunction),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers),DatabaseObjectSubClass.DmlTrigger),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDDLTriggers),DatabaseObjectSubClass.DdlTrigger),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeDefaultBindings),DatabaseObjectSubClass.TypeDefaultBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypeRuleBindings),DatabaseObjectSubClass.TypeRuleBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnDefaultBindings), DatabaseObjectSubClass.ColumnDefaultBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnRuleBindings), DatabaseObjectSubClass.ColumnRuleBinding),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysPlanGuides), DatabaseObjectSubClass.PlanGuide),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabasePermissions), DatabaseObjectSubClass.Permission),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextCatalogs), DatabaseObjectSubClass.FullTextCatalog),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextIndexes), DatabaseObjectSubClass.FullTextIndex),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysFullTextStopLists),DatabaseObjectSubClass.FullTextStopList),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAsymmetricKeys), DatabaseObjectSubClass.AsymmetricKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysCertificates), DatabaseObjectSubClass.Certificate),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSymmetricKeys), DatabaseObjectSubClass.SymmetricKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSpatialIndexes), DatabaseObjectSubClass.SpatialIndex), 
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLSchemaCollections), DatabaseObjectSubClass.XmlSchemaCollection),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysParameters), DatabaseObjectSubClass.Parameter),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes),DatabaseObjectSubClass.Type),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas),DatabaseObjectSubClass.Schema),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysRoleMembers),DatabaseObjectSubClass.RoleMember),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalDataSources),DatabaseObjectSubClass.ExternalDataSource),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalFileFormats),DatabaseObjectSubClass.ExternalFileFormat),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysExternalTables),DatabaseObjectSubClass.ExternalTable),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysRemoteDatabases),DatabaseObjectSubClass.RemoteDatabase),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSecurityPredicates),DatabaseObjectSubClass.SecurityPolicy),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDatabaseScopedCredentials),DatabaseObjectSubClass.Credential),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnMasterKeys),DatabaseObjectSubClass.ColumnMasterKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumnEncryptionKeys),DatabaseObjectSubClass.ColumnEncryptionKey),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes),DatabaseObjectSubClass.AssemblyType),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies),DatabaseObjectSubClass.Assembly),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyFiles),DatabaseObjectSubClass.AssemblyFile)
                    
               };
            }
        }

        /// <summary>
        /// delegate list use for read after an update to this store
        /// </summary>
        /// <value><c>Delegate List</c>.</value>
        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
        {
            // Allocates a new array on each access, like the other two list properties.
            get
            {
                // Covers tables and what hangs off them (XML and ordinary indexes, statistics,
                // primary key, unique and foreign key constraints, columns and DML triggers), plus
                // views, user-defined and assembly types, assemblies, assembly files and schemas.
                // Check and default constraints, permissions, extended properties, security
                // objects and external objects have no entry, so this list never dispatches their
                // readers; a type that a storage-object read must pick up needs an entry here.
                return new SchemaReadObjectType[] {
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysTables),DatabaseObjectSubClass.Table),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysXMLIndexes),DatabaseObjectSubClass.XmlIndex),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysPrimaryKeyConstraints),DatabaseObjectSubClass.PrimaryKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUniqueConstraints),DatabaseObjectSubClass.UniqueConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysForeignKeyConstraints),DatabaseObjectSubClass.ForeignKeyConstraint),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysViews),DatabaseObjectSubClass.View),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysStatisticsCollections), DatabaseObjectSubClass.Statistics),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysIndexes), DatabaseObjectSubClass.Index),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysColumns), DatabaseObjectSubClass.Column),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysUserDefinedTypes),DatabaseObjectSubClass.Type),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysSchemas),DatabaseObjectSubClass.Schema),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysDMLTriggers),DatabaseObjectSubClass.DmlTrigger),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyUserDefinedTypes),DatabaseObjectSubClass.AssemblyType),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblies),DatabaseObjectSubClass.Assembly),
                    new SchemaReadObjectType(new ObjectReadDelegate(_readSysAssemblyFiles),DatabaseObjectSubClass.AssemblyFile)
               };
            }
        }


        /// <summary>
        /// Fixed override: every instance reports true, whatever connection string, server name or
        /// mode it was built with.
        /// </summary>
        protected override bool IsAzure
        {
            get
            {
                return true;
            }
        }


        #region Azure2016 data readers

        /// <summary>
        /// Reader methods match the ObjectReadDelegate shape (IDataReader, SchemaContainer), so
        /// they can be wrapped in the list entries above. Each one swaps the argument order when
        /// calling ReadObjects, which takes the container first.
        /// </summary>
        private void _readSysColumnMasterKeys(IDataReader dataReader, SchemaContainer Container)
        {
            // The generic type argument alone decides what is built: a method copied without
            // changing T would hand its rows to the wrong element type.
            SchemaObjectReader<SysColumnMasterKey>.ReadObjects(Container, dataReader);
        }

        private void _readSysColumnEncryptionKeys(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnEncryptionKey>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// This is the entry tagged DatabaseObjectSubClass.Credential in both full lists; the tag
        /// and the method name differ, so search by method name when tracing it.
        /// </summary>
        private void _readSysDatabaseScopedCredentials(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseScopedCredential>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// Tagged RemoteDatabase in the comparison and navigation lists; the storage-object list
        /// has no entry for it.
        /// </summary>
        private void _readSysRemoteDatabases(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRemoteDatabase>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// External data sources, file formats and tables follow one another in both full lists,
        /// and none of them appears in the storage-object list.
        /// </summary>
        private void _readSysExternalDataSources(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExternalDataSource>.ReadObjects(Container, dataReader);
        }

        private void _readSysExternalFileFormats(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExternalFileFormat>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// External tables are built as SysExternalTable, not SysTable, and have no storage-object
        /// entry even though that list carries ordinary tables.
        /// </summary>
        private void _readSysExternalTables(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExternalTable>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// The method is named for security predicates, while the element type it builds and the
        /// list tag it is paired with are SysSecurityPolicy and SecurityPolicy.
        /// </summary>
        private void _readSysSecurityPredicates(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSecurityPolicy>.ReadObjects(Container, dataReader);
        }

        #endregion


        #region Azure data readers
        /// <summary>
        /// Methods in this region name their reader parameter DataReader rather than dataReader;
        /// the difference is only in case and has no effect on the call.
        /// </summary>
        private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Sequences come second in both full lists and are absent from the storage-object list.
        /// </summary>
        private void _readSysSequences(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// This reader is the first entry in both the comparison and navigation lists.
        /// </summary>
        private void _readSysFullTextPropertyLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reached only through NavigationReadDelegateList under the DatabaseEntry tag; the
        /// comparison and storage-object lists have no entry for it.
        /// </summary>
        private void _readSysDatabases(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Reached only through the navigation list, where the note beside its entry covers why.
        /// </summary>
        private void _readSysCollations(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Only the navigation list uses this reader and the system procedure parameter reader
        /// below, so comparison reads never dispatch SysSystemStoredProcedure or
        /// SysSystemProcedureParameter.
        /// </summary>
        private void _readSysSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Database users, roles and application roles sit together, in that order, in both full
        /// lists.
        /// </summary>
        private void _readSysDatabaseUsers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Builds SysDatabaseRole; application roles use the separate SysApplicationRole type in
        /// the next method.
        /// </summary>
        private void _readSysDatabaseRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
        }

        private void _readSysApplicationRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Appears in all three lists and is the first entry of the storage-object list.
        /// </summary>
        private void _readSysTables(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Extended properties are in both full lists but not in the storage-object list.
        /// </summary>
        private void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// XML indexes are in all three lists; in the storage-object list they directly follow
        /// tables.
        /// </summary>
        private void _readSysXMLIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Synonyms are read only through the comparison and navigation lists.
        /// </summary>
        private void _readSysSynonyms(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Standalone defaults are built as SysDefault, a type distinct from SysDefaultConstraint,
        /// which is read further down.
        /// </summary>
        private void _readSysStandaloneDefaults(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Standalone rules build SysRule; rule bindings to types and columns have their own
        /// readers below.
        /// </summary>
        private void _readSysStandaloneRules(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Primary key constraints are present in all three lists.
        /// </summary>
        private void _readSysPrimaryKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Check constraints are left out of the storage-object list, unlike primary key, unique
        /// and foreign key constraints.
        /// </summary>
        private void _readSysCheckConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
        }

        private void _readSysUniqueConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Default constraints, like check constraints, have no storage-object entry.
        /// </summary>
        private void _readSysDefaultConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Foreign key constraints appear in all three lists and are the last constraint reader in
        /// the storage-object list, just before views.
        /// </summary>
        private void _readSysForeignKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// User stored procedures build SysStoredProcedure; system procedures use
        /// SysSystemStoredProcedure through the navigation-only reader above.
        /// </summary>
        private void _readSysStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Replication filter procedures are read only through the two full lists.
        /// </summary>
        private void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Views appear in all three lists.
        /// </summary>
        private void _readSysViews(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Scalar, inline table and table functions each have their own reader and element type,
        /// and none of them is in the storage-object list.
        /// </summary>
        private void _readSysScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysInlineTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
        }

        private void _readSysTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// DML triggers are in all three lists, while DDL triggers in the next method are only in
        /// the two full lists.
        /// </summary>
        private void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
        }

        private void _readSysDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// This and the three binding readers that follow each build their own element type; type
        /// bindings and column bindings are separate subclasses in the lists.
        /// </summary>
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

        /// <summary>
        /// Paired with the Statistics tag; the method name speaks of collections, but the element
        /// type it builds is SysStatistics.
        /// </summary>
        private void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Indexes appear in all three lists, directly after statistics in each one.
        /// </summary>
        private void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Plan guides are read only through the two full lists.
        /// </summary>
        private void _readSysPlanGuides(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Paired with the Permission tag in both full lists and absent from the storage-object
        /// list.
        /// </summary>
        private void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Full-text catalogs, indexes and stop lists follow permissions in both full lists; the
        /// full-text property list reader is separate and comes first in those lists.
        /// </summary>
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

        /// <summary>
        /// Asymmetric keys, certificates and symmetric keys are read one after another in both full
        /// lists, apart from the column master key and column encryption key readers.
        /// </summary>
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

        /// <summary>
        /// Spatial indexes have their own element type, separate from _readSysIndexes and
        /// _readSysXMLIndexes; only those two index readers are in the storage-object list.
        /// </summary>
        private void _readSysSpatialIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// XML schema collections are read only through the two full lists, directly before
        /// columns.
        /// </summary>
        private void _readSysXMLSchemaCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Columns and parameters are built as separate element types, and only columns appear in
        /// the storage-object list.
        /// </summary>
        private void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Builds SysParameter, distinct from the SysSystemProcedureParameter elements built by the
        /// navigation-only reader above.
        /// </summary>
        private void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Builds SysType for user-defined types; assembly-backed types go through
        /// _readSysAssemblyUserDefinedTypes and SysAssemblyType instead.
        /// </summary>
        private void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Schemas appear in all three lists.
        /// </summary>
        private void _readSysSchemas(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Role members appear in both full lists directly after schemas.
        /// </summary>
        private void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// This and the next two dependency readers are referenced only by
        /// ComparisonReadDelegateList, so navigation and storage-object reads never dispatch them.
        /// </summary>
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
        /// The assembly type, assembly and assembly file readers form the last three entries of
        /// every list, in that order.
        /// </summary>
        private void _readSysAssemblies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyFiles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
        }

        private void _readSysAssemblyUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
        }
        #endregion

        #region Overridable methods to standardize container client code
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="source">Connection string as the source</param>
        /// <param name="collation">Collation for the destination database</param>
        /// <param name="serviceBrokerGuid">service broker guid for the destination</param>
        /// <param name="serverName">the server name of the data source</param>
        /// <param name="databaseName">the database name of the data source</param>
        /// <param name="defaultSchemaName">default schema name for the data source</param>
        /// <param name="mode">container mode used for the read</param>
        internal Azure2016SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode) : base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode) { }

        /// <summary>
        /// Get the sql text to read based upon the container mode being used. Comparison and DatabaseNavigation share the full read; Navigation and Storage Object Navigation have their own.
        /// </summary>
        /// <param name="mode">Container.ContainerMode</param>
        /// <returns>embedded resource sql text</returns>
        protected override string ReadSql(ContainerMode mode)
        {
            // Two modes fall through to the same resource, while the other two each get their own
            // script.
            switch (mode)
            {
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    return Properties.Resources.Azure2016;
                case ContainerMode.Navigation:
                    return Properties.Resources.Azure2016Navigation;
                case ContainerMode.StorageObjectNavigation:
                    return Properties.Resources.Azure2016StorageObjectNavigation;
                // Any other ContainerMode value, including one added to the enumeration later,
                // lands here and raises ArgumentException. The message is built with
                // CurrentCulture from a resource format string and the mode's name.
                default:
                    throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Properties.Strings.Azure2016SchemaReader_ReadSql_Could_not_return_SQL_for_Azure_in_ContainerMode___0_, mode.ToString()));
            }
        }

        /// <summary>
        /// server version of the data source
        /// </summary>
        protected override DatabaseServerVersion ServerVersion
        {
            // Reports SqlServer2016 on every call without querying the server.
            get
            {
                return DatabaseServerVersion.SqlServer2016;
            }
        }

        /// <summary>
        /// Perform any operations after the delegates have completed to clean up missing connections
        /// </summary>
        /// <param name="container">SchemaContainer</param>
        protected override void PostProcess(SchemaContainer container)
        {
            // Returns straight away: nothing is done after the delegates finish, so any post-read
            // pass this reader needs must be added here.
            return;
        }

        #endregion
    }
}
