/*
 * Configures schema reading against Azure SQL at the 2017 server version by giving its base reader
 * mode-specific SQL text and ordered tables of read steps. ReadSql picks one of three embedded SQL
 * resources from the ContainerMode and throws for any other mode, while ServerVersion and IsAzure
 * report fixed values. Each of the three list properties builds a fresh array that pairs an
 * ObjectReadDelegate with the DatabaseObjectSubClass it fills, grouped so that tables, routines
 * and security objects come before columns, parameters and types, which come before schemas and
 * other dependent objects. Every delegate target is a private method that forwards its reader and
 * container to SchemaObjectReader<T>.ReadObjects for one element type. The class declares no
 * fields, so each property and each ReadSql call returns the same content every time.
 */
using System;
using System.Linq;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;
using System.Data;
using System.Globalization;
using System.Reflection;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// Defines a SchemaReader implementation for SQL Server 2017 (Azure).
    /// </summary>
    internal class Azure2017SchemaReader : SqlServerSchemaReader
    {
        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Azure2017SchemaReader"/> class.
        /// </summary>
        internal Azure2017SchemaReader(string source, string collation, string serviceBrokerGuid, string serverName
            , string databaseName, string defaultSchemaName, ContainerMode mode)
            : base(source, collation, serviceBrokerGuid, serverName, databaseName, defaultSchemaName, mode)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns an SQL string that will be executed in the database.
        /// </summary>
        protected override string ReadSql(ContainerMode mode)
        {
            // The mode chooses which embedded SQL text the base reader runs; the result is a
            // resource string, not a file path, so adding a mode means adding both a case here and
            // a resource.
            switch (mode)
            {
                // Comparison and DatabaseNavigation stack onto one return, so both modes run
                // exactly the same SQL text; splitting them later needs a separate resource for
                // DatabaseNavigation.
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    // The resource names carry 2016 even though this reader reports SqlServer2017
                    // below; the switch only selects text and performs no version check.
                    return Resources.Azure2016;
                // Navigation uses its own SQL text, which pairs with the longer
                // NavigationReadDelegateList that also reads databases, collations and system
                // procedures.
                case ContainerMode.Navigation:
                    return Resources.Azure2016Navigation;
                // StorageObjectNavigation gets the narrowest SQL text, matching the short storage
                // list of tables, indexes, columns and related objects.
                case ContainerMode.StorageObjectNavigation:
                    return Resources.Azure2016StorageObjectNavigation;
                // Any mode not named above falls here, including a ContainerMode value cast from
                // an integer that matches no member; no empty string or fallback SQL is returned.
                default:
                    // The message is formatted with the current culture, and the mode is inserted
                    // at placeholder 0, so a defined member shows its name while an undefined
                    // value shows its number.
                    throw new ArgumentException(string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.Azure2016SchemaReader_ReadSql_Could_not_return_SQL_for_Azure_in_ContainerMode___0_,
                        mode));
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the server version.
        /// </summary>
        protected override DatabaseServerVersion ServerVersion
        {
            // A constant, so every instance reports SqlServer2017 no matter which source, server
            // or database names the constructor received.
            get { return DatabaseServerVersion.SqlServer2017; }
        }

        /// <summary>
        /// Method that will be invoked after all object processing for the concreate Container class into which this SchemaReader is reading.
        /// </summary>
        protected override void PostProcess(SchemaContainer container)
        {
        }

        /// <summary>
        /// Gets the ordered (on purpose) list of what to select, and merging a DataTable.
        /// </summary>
        internal override SchemaReadObjectType[] ComparisonReadDelegateList
        {
            // Each read of this property allocates a new array and new delegates, so callers never
            // share a list; editing one returned array has no effect on the next read.
            get
            {
                // The order of entries in this array is the order they are listed, and the summary
                // marks that order as deliberate: first-tier objects such as tables, procedures,
                // functions and keys come first, then columns, parameters and types in the second
                // tier, then schemas, role members, dependencies, external objects and assemblies
                // in the third. A new reader should be placed in the tier whose objects it
                // follows. Only this list reads the three executable dependency kinds.
                return new SchemaReadObjectType[] 
                {
                    // 1st tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextPropertyLists) , DatabaseObjectSubClass.FullTextPropertyList ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSequences) , DatabaseObjectSubClass.Sequence ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseProperties ) , DatabaseObjectSubClass.DatabaseProperty ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseUsers ) , DatabaseObjectSubClass.DatabaseUser ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseRoles ) , DatabaseObjectSubClass.DatabaseRole ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysApplicationRoles ) , DatabaseObjectSubClass.ApplicationRole ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysTables ) , DatabaseObjectSubClass.Table ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExtendedProperties ) , DatabaseObjectSubClass.ExtendedProperty ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysXMLIndexes ) , DatabaseObjectSubClass.XmlIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSynonyms ) , DatabaseObjectSubClass.Synonym ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStandaloneDefaults ) , DatabaseObjectSubClass.Default ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStandaloneRules ) , DatabaseObjectSubClass.Rule ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysPrimaryKeyConstraints ) , DatabaseObjectSubClass.PrimaryKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysCheckConstraints ) , DatabaseObjectSubClass.CheckConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUniqueConstraints ) , DatabaseObjectSubClass.UniqueConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDefaultConstraints ) , DatabaseObjectSubClass.DefaultConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysForeignKeyConstraints ) , DatabaseObjectSubClass.ForeignKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStoredProcedures ) , DatabaseObjectSubClass.StoredProcedure ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysReplicationFilterProcedures ) , DatabaseObjectSubClass.ReplicationFilterProcedure ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysViews ) , DatabaseObjectSubClass.View ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysScalarFunctions ) , DatabaseObjectSubClass.ScalarFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysInlineTableFunctions ) , DatabaseObjectSubClass.InlineTableFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysTableFunctions ) , DatabaseObjectSubClass.TableFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDMLTriggers ) , DatabaseObjectSubClass.DmlTrigger ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDDLTriggers ) , DatabaseObjectSubClass.DdlTrigger ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypeDefaultBindings ) , DatabaseObjectSubClass.TypeDefaultBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypeRuleBindings ) , DatabaseObjectSubClass.TypeRuleBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnDefaultBindings ) , DatabaseObjectSubClass.ColumnDefaultBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnRuleBindings ) , DatabaseObjectSubClass.ColumnRuleBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStatisticsCollections ) , DatabaseObjectSubClass.Statistics ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysIndexes ) , DatabaseObjectSubClass.Index ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysPlanGuides ) , DatabaseObjectSubClass.PlanGuide ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabasePermissions ) , DatabaseObjectSubClass.Permission ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextCatalogs ) , DatabaseObjectSubClass.FullTextCatalog ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextIndexes ) , DatabaseObjectSubClass.FullTextIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextStopLists ) , DatabaseObjectSubClass.FullTextStopList ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAsymmetricKeys ) , DatabaseObjectSubClass.AsymmetricKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysCertificates ) , DatabaseObjectSubClass.Certificate ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSymmetricKeys ) , DatabaseObjectSubClass.SymmetricKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSpatialIndexes ) , DatabaseObjectSubClass.SpatialIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysXMLSchemaCollections ) , DatabaseObjectSubClass.XmlSchemaCollection ),

                    // 2nd tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumns ) , DatabaseObjectSubClass.Column ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysParameters ) , DatabaseObjectSubClass.Parameter ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypes ) , DatabaseObjectSubClass.Type ),

                    // 3rd tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSchemas ) , DatabaseObjectSubClass.Schema ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysRoleMembers ) , DatabaseObjectSubClass.RoleMember ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExecutableDependencies ) , DatabaseObjectSubClass.ExecutableDependency ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExecutableXMLCollectionDependencies ) , DatabaseObjectSubClass.ExecutableXmlCollectionDependency ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExecutableColumnDependencies ) , DatabaseObjectSubClass.ExecutableColumnDependency ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalDataSources ) , DatabaseObjectSubClass.ExternalDataSource ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalFileFormats ) , DatabaseObjectSubClass.ExternalFileFormat ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalTables) , DatabaseObjectSubClass.ExternalTable ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysRemoteDatabases) , DatabaseObjectSubClass.RemoteDatabase ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSecurityPredicates), DatabaseObjectSubClass.SecurityPolicy),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseScopedCredentials ), DatabaseObjectSubClass.Credential ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnMasterKeys ), DatabaseObjectSubClass.ColumnMasterKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnEncryptionKeys ), DatabaseObjectSubClass.ColumnEncryptionKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyUserDefinedTypes ) , DatabaseObjectSubClass.AssemblyType ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblies ) , DatabaseObjectSubClass.Assembly ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyFiles ) , DatabaseObjectSubClass.AssemblyFile ),
                };
            }
        }

        /// <summary>
        /// Gets the ordered (on purpose) list of what to select, and merging a DataTable.
        /// </summary>
        internal override SchemaReadObjectType[] NavigationReadDelegateList
        {
            // Like the comparison list, this getter builds a new array on every access, so
            // repeated reads return equal but separate arrays.
            get
            {
                // This list matches the comparison list except for two differences: the first tier
                // adds databases, collations, system stored procedures and their parameters right
                // after the database properties entry, and the third tier drops the executable,
                // XML collection and column dependency readers. Keep both lists in step when
                // adding an object kind that both modes need.
                return new SchemaReadObjectType[] 
                {
                    // 1st tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextPropertyLists) , DatabaseObjectSubClass.FullTextPropertyList ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSequences) , DatabaseObjectSubClass.Sequence ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseProperties ) , DatabaseObjectSubClass.DatabaseProperty ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabases ) , DatabaseObjectSubClass.DatabaseEntry ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysCollations ) , DatabaseObjectSubClass.Collation ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSystemStoredProcedures ) , DatabaseObjectSubClass.SystemStoredProcedure ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSystemProcedureParameters ) , DatabaseObjectSubClass.SystemProcedureParameter ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseUsers ) , DatabaseObjectSubClass.DatabaseUser ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseRoles ) , DatabaseObjectSubClass.DatabaseRole ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysApplicationRoles ) , DatabaseObjectSubClass.ApplicationRole ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysTables ) , DatabaseObjectSubClass.Table ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExtendedProperties ) , DatabaseObjectSubClass.ExtendedProperty ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysXMLIndexes ) , DatabaseObjectSubClass.XmlIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSynonyms ) , DatabaseObjectSubClass.Synonym ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStandaloneDefaults ) , DatabaseObjectSubClass.Default ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStandaloneRules ) , DatabaseObjectSubClass.Rule ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysPrimaryKeyConstraints ) , DatabaseObjectSubClass.PrimaryKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysCheckConstraints ) , DatabaseObjectSubClass.CheckConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUniqueConstraints ) , DatabaseObjectSubClass.UniqueConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDefaultConstraints ) , DatabaseObjectSubClass.DefaultConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysForeignKeyConstraints ) , DatabaseObjectSubClass.ForeignKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStoredProcedures ) , DatabaseObjectSubClass.StoredProcedure ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysReplicationFilterProcedures ) , DatabaseObjectSubClass.ReplicationFilterProcedure ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysViews ) , DatabaseObjectSubClass.View ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysScalarFunctions ) , DatabaseObjectSubClass.ScalarFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysInlineTableFunctions ) , DatabaseObjectSubClass.InlineTableFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysTableFunctions ) , DatabaseObjectSubClass.TableFunction ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDMLTriggers ) , DatabaseObjectSubClass.DmlTrigger ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDDLTriggers ) , DatabaseObjectSubClass.DdlTrigger ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypeDefaultBindings ) , DatabaseObjectSubClass.TypeDefaultBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypeRuleBindings ) , DatabaseObjectSubClass.TypeRuleBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnDefaultBindings ) , DatabaseObjectSubClass.ColumnDefaultBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnRuleBindings ) , DatabaseObjectSubClass.ColumnRuleBinding ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStatisticsCollections ) , DatabaseObjectSubClass.Statistics ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysIndexes ) , DatabaseObjectSubClass.Index ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysPlanGuides ) , DatabaseObjectSubClass.PlanGuide ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabasePermissions ) , DatabaseObjectSubClass.Permission ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextCatalogs ) , DatabaseObjectSubClass.FullTextCatalog ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextIndexes ) , DatabaseObjectSubClass.FullTextIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysFullTextStopLists ) , DatabaseObjectSubClass.FullTextStopList ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAsymmetricKeys ) , DatabaseObjectSubClass.AsymmetricKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysCertificates ) , DatabaseObjectSubClass.Certificate ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSymmetricKeys ) , DatabaseObjectSubClass.SymmetricKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSpatialIndexes ) , DatabaseObjectSubClass.SpatialIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysXMLSchemaCollections ) , DatabaseObjectSubClass.XmlSchemaCollection ),

                    // 2nd tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumns ) , DatabaseObjectSubClass.Column ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysParameters ) , DatabaseObjectSubClass.Parameter ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypes ) , DatabaseObjectSubClass.Type ),

                    // 3rd tier
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSchemas ) , DatabaseObjectSubClass.Schema ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysRoleMembers ) , DatabaseObjectSubClass.RoleMember ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalDataSources ) , DatabaseObjectSubClass.ExternalDataSource ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalFileFormats ) , DatabaseObjectSubClass.ExternalFileFormat ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysExternalTables) , DatabaseObjectSubClass.ExternalTable ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysRemoteDatabases) , DatabaseObjectSubClass.RemoteDatabase ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSecurityPredicates), DatabaseObjectSubClass.SecurityPolicy),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDatabaseScopedCredentials ), DatabaseObjectSubClass.Credential ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnMasterKeys ), DatabaseObjectSubClass.ColumnMasterKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumnEncryptionKeys ), DatabaseObjectSubClass.ColumnEncryptionKey ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyUserDefinedTypes ) , DatabaseObjectSubClass.AssemblyType ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblies ) , DatabaseObjectSubClass.Assembly ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyFiles ) , DatabaseObjectSubClass.AssemblyFile ),
                };
            }
        }

        /// <summary>
        /// Reads only the objects tied to storage: fifteen entries with no tier markers, covering
        /// tables, their indexes, key and unique constraints, views, statistics, columns, types,
        /// schemas, DML triggers and assemblies.
        /// </summary>
        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
        {
            // A new array is built per access here too, so the returned list can be modified by a
            // caller without touching this reader.
            get
            {
                // The order differs from the two longer lists: columns follow indexes directly,
                // and DML triggers appear after schemas instead of among the first-tier objects.
                // Check and default constraints, procedures and functions are not read in this
                // mode.
                return new SchemaReadObjectType[] 
                {
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysTables ) , DatabaseObjectSubClass.Table ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysXMLIndexes ) , DatabaseObjectSubClass.XmlIndex ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysPrimaryKeyConstraints ) , DatabaseObjectSubClass.PrimaryKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUniqueConstraints ) , DatabaseObjectSubClass.UniqueConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysForeignKeyConstraints ) , DatabaseObjectSubClass.ForeignKeyConstraint ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysViews ) , DatabaseObjectSubClass.View ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysStatisticsCollections ) , DatabaseObjectSubClass.Statistics ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysIndexes ) , DatabaseObjectSubClass.Index ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysColumns ) , DatabaseObjectSubClass.Column ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysUserDefinedTypes ) , DatabaseObjectSubClass.Type ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysSchemas ) , DatabaseObjectSubClass.Schema ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysDMLTriggers ) , DatabaseObjectSubClass.DmlTrigger ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyUserDefinedTypes ) , DatabaseObjectSubClass.AssemblyType ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblies ) , DatabaseObjectSubClass.Assembly ),
                    new SchemaReadObjectType( new ObjectReadDelegate( _readSysAssemblyFiles ) , DatabaseObjectSubClass.AssemblyFile ),
                };
            }
        }

        /// <summary>
        /// Marks this reader as the Azure variant for the base class.
        /// </summary>
        protected override bool IsAzure
        {
            get
            {
                // A constant, so the flag cannot vary between instances or modes.
                return true;
            }
        }

        #endregion

        #region Read Methods

        /// <summary>
        /// Appears only in the comparison and navigation lists, in the third tier just before the
        /// column encryption key reader, and fills the ColumnMasterKey subclass.
        /// </summary>
        private void _readSysColumnMasterKeys(IDataReader dataReader, SchemaContainer Container)
        {
            // The container goes first and the reader second, the reverse of this method's own
            // parameter order; every read method below follows the same pattern.
            SchemaObjectReader<SysColumnMasterKey>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// Paired with ColumnEncryptionKey in the comparison and navigation lists, where it is
        /// placed directly after the column master key reader.
        /// </summary>
        private void _readSysColumnEncryptionKeys(IDataReader dataReader, SchemaContainer Container)
        {
            // The element type read is SysColumnEncryptionKey, selected only through the generic
            // argument.
            SchemaObjectReader<SysColumnEncryptionKey>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// Registered under the Credential subclass rather than a subclass named after database
        /// scoped credentials, in the comparison and navigation lists only.
        /// </summary>
        private void _readSysDatabaseScopedCredentials(IDataReader dataReader, SchemaContainer Container)
        {
            // The generic argument SysDatabaseScopedCredential alone decides which element type
            // ReadObjects builds.
            SchemaObjectReader<SysDatabaseScopedCredential>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// Used in the third tier of the comparison and navigation lists, after external tables and
        /// before security policies.
        /// </summary>
        private void _readSysRemoteDatabases(IDataReader dataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRemoteDatabase>.ReadObjects(Container, dataReader);
        }
        /// <summary>
        /// First of the three external-object readers; in both lists that use them the order is
        /// data sources, file formats, then external tables.
        /// </summary>
        private void _readSysExternalDataSources(IDataReader dataReader, SchemaContainer Container)
        {
            // Reads SysExternalDataSource elements for the ExternalDataSource subclass.
            SchemaObjectReader<SysExternalDataSource>.ReadObjects(Container, dataReader);
        }
        /// <summary>
        /// Sits between the external data source and external table readers in the comparison and
        /// navigation lists.
        /// </summary>
        private void _readSysExternalFileFormats(IDataReader dataReader, SchemaContainer Container)
        {
            // Reads SysExternalFileFormat elements for the ExternalFileFormat subclass.
            SchemaObjectReader<SysExternalFileFormat>.ReadObjects(Container, dataReader);
        }
        /// <summary>
        /// Last of the external-object readers in both lists that include it, placed after data
        /// sources and file formats.
        /// </summary>
        private void _readSysExternalTables(IDataReader dataReader, SchemaContainer Container)
        {
            // Reads SysExternalTable elements; the storage list does not include this reader.
            SchemaObjectReader<SysExternalTable>.ReadObjects(Container, dataReader);
        }
        /// <summary>
        /// The method name speaks of security predicates, but the list pairs it with the
        /// SecurityPolicy subclass and the generic argument below is SysSecurityPolicy.
        /// </summary>
        private void _readSysSecurityPredicates(IDataReader dataReader, SchemaContainer Container)
        {
            // Whatever ReadObjects produces here is typed as SysSecurityPolicy, so a change of
            // element type happens in this generic argument, not in the method name.
            SchemaObjectReader<SysSecurityPolicy>.ReadObjects(Container, dataReader);
        }

        /// <summary>
        /// Third entry of the first tier in both the comparison and navigation lists; in navigation
        /// the database entry reader follows it directly.
        /// </summary>
        private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysDatabaseProperty elements for the DatabaseProperty subclass.
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Second entry in the comparison and navigation lists, right after full-text property
        /// lists.
        /// </summary>
        private void _readSysSequences(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysSequence elements for the Sequence subclass.
            SchemaObjectReader<SysSequence>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// First entry in both the comparison and navigation lists; it is absent from the storage
        /// list.
        /// </summary>
        private void _readSysFullTextPropertyLists(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysFullTextPropertyList elements for the FullTextPropertyList subclass.
            SchemaObjectReader<SysFullTextPropertyList>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Used only by the navigation list, where it fills the DatabaseEntry subclass; the generic
        /// argument is SysDatabaseEntry, not a type named after databases.
        /// </summary>
        private void _readSysDatabases(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysDatabaseEntry elements and is absent from both the comparison and storage
            // lists.
            SchemaObjectReader<SysDatabaseEntry>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Navigation-only reader placed right after the database entries and before the system
        /// stored procedures.
        /// </summary>
        private void _readSysCollations(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysCollation elements for the Collation subclass.
            SchemaObjectReader<SysCollation>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Navigation-only; it comes before the system procedure parameter reader in that list.
        /// </summary>
        private void _readSysSystemStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysSystemStoredProcedure elements for the SystemStoredProcedure subclass.
            SchemaObjectReader<SysSystemStoredProcedure>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Navigation-only and placed directly after the system stored procedure reader, so
        /// procedures are read before their parameters.
        /// </summary>
        private void _readSysSystemProcedureParameters(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysSystemProcedureParameter elements for the SystemProcedureParameter
            // subclass.
            SchemaObjectReader<SysSystemProcedureParameter>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Heads the security principals in the first tier of both longer lists: users, then
        /// database roles, then application roles.
        /// </summary>
        private void _readSysDatabaseUsers(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysDatabaseUser elements for the DatabaseUser subclass.
            SchemaObjectReader<SysDatabaseUser>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Placed between database users and application roles in the comparison and navigation
        /// lists.
        /// </summary>
        private void _readSysDatabaseRoles(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysDatabaseRole elements; role membership is read separately in the third
            // tier.
            SchemaObjectReader<SysDatabaseRole>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last of the three principal readers, placed just before tables in both longer lists.
        /// </summary>
        private void _readSysApplicationRoles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysApplicationRole>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// The only reader shared by all three lists as an early entry: first in the storage list
        /// and seventh in the comparison list.
        /// </summary>
        private void _readSysTables(IDataReader DataReader, SchemaContainer Container)
        {
            // Reads SysTable elements for the Table subclass; their columns come later from the
            // column reader.
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Appears in the comparison and navigation lists right after tables, but not in the
        /// storage list.
        /// </summary>
        private void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Used by all three lists; in the storage list it comes right after tables, ahead of the
        /// constraint readers.
        /// </summary>
        private void _readSysXMLIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlIndex>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// First-tier reader in the comparison and navigation lists, between XML indexes and
        /// standalone defaults.
        /// </summary>
        private void _readSysSynonyms(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSynonym>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Registered under the Default subclass and reads SysDefault; the word standalone appears
        /// only in the method name.
        /// </summary>
        private void _readSysStandaloneDefaults(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefault>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Registered under the Rule subclass and reads SysRule, following standalone defaults in
        /// both longer lists.
        /// </summary>
        private void _readSysStandaloneRules(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRule>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Shared by all three lists, and always the first constraint reader in each of them.
        /// </summary>
        private void _readSysPrimaryKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPrimaryKeyConstraint>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Read only in the comparison and navigation modes; the storage list has no check
        /// constraint entry.
        /// </summary>
        private void _readSysCheckConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCheckConstraint>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Shared by all three lists, after primary key constraints in each.
        /// </summary>
        private void _readSysUniqueConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysUniqueConstraint>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, read between unique and foreign key constraints.
        /// </summary>
        private void _readSysDefaultConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDefaultConstraint>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last constraint reader in every list; the storage list follows it with views.
        /// </summary>
        private void _readSysForeignKeyConstraints(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysForeignKeyConstraint>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Starts the block of routine readers in both longer lists, before replication filter
        /// procedures, views and functions.
        /// </summary>
        private void _readSysStoredProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStoredProcedure>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, between stored procedures and views.
        /// </summary>
        private void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// In all three lists; in the storage list it follows foreign key constraints and precedes
        /// statistics.
        /// </summary>
        private void _readSysViews(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// First of three function readers in the longer lists: scalar, then inline table, then
        /// table functions.
        /// </summary>
        private void _readSysScalarFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysScalarFunction>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Placed between scalar and table function readers in the comparison and navigation lists.
        /// </summary>
        private void _readSysInlineTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysInlineTableFunction>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last function reader, followed by DML triggers in both longer lists.
        /// </summary>
        private void _readSysTableFunctions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTableFunction>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// The only trigger reader in the storage list, where it sits after schemas rather than
        /// with the first-tier objects.
        /// </summary>
        private void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, directly after DML triggers.
        /// </summary>
        private void _readSysDDLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDdlTrigger>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Paired with the TypeDefaultBinding subclass and SysTypeDefaultBinding, though the method
        /// name refers to user defined types.
        /// </summary>
        private void _readSysUserDefinedTypeDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeDefaultBinding>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Paired with TypeRuleBinding and SysTypeRuleBinding, following the type default binding
        /// reader.
        /// </summary>
        private void _readSysUserDefinedTypeRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTypeRuleBinding>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Reads column default bindings after both type binding readers in the comparison and
        /// navigation lists.
        /// </summary>
        private void _readSysColumnDefaultBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnDefaultBinding>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last of the four binding readers, placed before statistics in both longer lists.
        /// </summary>
        private void _readSysColumnRuleBindings(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumnRuleBinding>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// The name says collections, but each element read is SysStatistics under the Statistics
        /// subclass; used by all three lists.
        /// </summary>
        private void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Always read immediately after statistics in all three lists.
        /// </summary>
        private void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, between indexes and permissions.
        /// </summary>
        private void _readSysPlanGuides(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPlanGuide>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Registered under the Permission subclass and reads SysPermission, despite the
        /// database-specific method name.
        /// </summary>
        private void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// First of three full-text readers in the longer lists: catalogs, then indexes, then stop
        /// lists.
        /// </summary>
        private void _readSysFullTextCatalogs(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextCatalog>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Reads full-text indexes after catalogs in the comparison and navigation lists.
        /// </summary>
        private void _readSysFullTextIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextIndex>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last full-text reader, followed by the key and certificate readers.
        /// </summary>
        private void _readSysFullTextStopLists(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFullTextStopList>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Key and certificate readers run in this order in both longer lists: asymmetric keys,
        /// certificates, symmetric keys.
        /// </summary>
        private void _readSysAsymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAsymmetricKey>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Placed between asymmetric and symmetric keys.
        /// </summary>
        private void _readSysCertificates(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysCertificate>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Followed by spatial indexes in the comparison and navigation lists.
        /// </summary>
        private void _readSysSymmetricKeys(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSymmetricKey>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only; the storage list reads general indexes but not spatial
        /// ones.
        /// </summary>
        private void _readSysSpatialIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSpatialIndex>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Last entry of the first tier in both longer lists, so XML schema collections are read
        /// before columns and parameters.
        /// </summary>
        private void _readSysXMLSchemaCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysXmlSchemaCollection>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// First second-tier reader in the longer lists, after every table, view and function
        /// reader; in the storage list it follows indexes.
        /// </summary>
        private void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, reading parameters after the routines that own them.
        /// </summary>
        private void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Fills the Type subclass with SysType elements; used by all three lists, right after
        /// columns in storage mode.
        /// </summary>
        private void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// First third-tier reader in the longer lists and present in all three, always after
        /// columns and types.
        /// </summary>
        private void _readSysSchemas(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysSchema>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison and navigation only, read after the users and roles of the first tier.
        /// </summary>
        private void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Used only by the comparison list; the navigation and storage lists skip all three
        /// dependency readers.
        /// </summary>
        private void _readSysExecutableDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison-only, between executable dependencies and executable column dependencies.
        /// </summary>
        private void _readSysExecutableXMLCollectionDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableXmlCollectionDependency>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Comparison-only and the last of the three dependency readers, placed before the
        /// external-object readers.
        /// </summary>
        private void _readSysExecutableColumnDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Present in every list, always between assembly types and assembly files.
        /// </summary>
        private void _readSysAssemblies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssembly>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Final entry of every list, so assembly files are read after all other objects.
        /// </summary>
        private void _readSysAssemblyFiles(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyFile>.ReadObjects(Container, DataReader);
        }
        /// <summary>
        /// Pairs with AssemblyType and SysAssemblyType; in every list it is the first of the three
        /// assembly readers.
        /// </summary>
        private void _readSysAssemblyUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysAssemblyType>.ReadObjects(Container, DataReader);
        }
        #endregion
    }
}
