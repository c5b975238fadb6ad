/*
 * Loads SQL Server 2000 schema metadata into a SchemaContainer by giving the base SQL Server
 * reader the pieces that are specific to this version. ReadSql picks one embedded SQL resource for
 * each ContainerMode it accepts. Three delegate lists each pair a reader method with a
 * DatabaseObjectSubClass, one list for comparison, one for navigation and one for storage-object
 * navigation. Every reader method hands the current IDataReader and the container to
 * SchemaObjectReader, closed over one element type. Outside the two navigation modes, PostProcess
 * then matches elements whose definition holds the "!LOOKUP" marker to SysComments rows by object
 * id and copies in their text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Events;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Strings = Garvibex.SchemaEngine.Properties.Strings;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    /// <summary>
    /// Holds no fields of its own: each member either returns a constant, switches on a mode,
    /// builds a fresh array, or works on the container passed to PostProcess.
    /// </summary>
    internal class SqlServer2000SchemaReader : SqlServerSchemaReader
    {
        /// <summary>
        /// Forwards every argument to the base constructor unchanged, except that it inserts
        /// string.Empty as the third argument, between collation and serverName, so a caller of
        /// this reader cannot set that value.
        /// </summary>
        internal SqlServer2000SchemaReader(string source, string collation, string serverName, string databaseName, string defaultSchemaName, ContainerMode mode)
            : base(source, collation, string.Empty, serverName, databaseName, defaultSchemaName, mode) {}

        /// <summary>
        /// Chooses the SQL script text from the Resources class for the requested mode. This
        /// switches on the mode argument, whereas PostProcess reads the Mode property.
        /// </summary>
        protected override string ReadSql(ContainerMode mode)
        {
            switch (mode)
            {
                // Comparison and DatabaseNavigation fall through to the same script, so both read
                // one query; PostProcess also treats the two alike and attaches module definitions
                // for both.
                case ContainerMode.Comparison:
                case ContainerMode.DatabaseNavigation:
                    return Resources.SQLServer2000;

                case ContainerMode.Navigation:
                    return Resources.SQLServer2000Navigation;

                case ContainerMode.StorageObjectNavigation:
                    return Resources.SQLServer2000StorageObjectNavigation;

                // Any ContainerMode value not listed above raises ArgumentException, and its
                // message is formatted with the literal version text 2000 and the rejected mode.
                default:
                    throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.SqlServerSchemaReader_ReadSql_Could_not_return_SQL_for_SQL_Server___0_in_ContainerMode___1_, "2000", mode));
            }
        }

        /// <summary>
        /// Fixed at SqlServer2000 for every instance, whatever arguments the constructor was given.
        /// </summary>
        protected override DatabaseServerVersion ServerVersion
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        /// <summary>
        /// Always false, because this reader has no Azure variant.
        /// </summary>
        protected override bool IsAzure
        {
            get { return false; }
        }

        #region Fake chain delegates

        /// <summary>
        /// Each method in this region has the same (IDataReader, SchemaContainer) shape so that it
        /// can be wrapped in a SchemaReadObjectType. Each forwards to
        /// SchemaObjectReader&lt;T&gt;.ReadObjects with the arguments in the opposite order,
        /// container first. Only the element type T differs between them. A new element kind
        /// therefore needs a method here plus an entry in each delegate list that should read it.
        /// This reader is the first entry in both the comparison and navigation lists.
        /// </summary>
        private void _readSysDatabaseProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDatabaseProperty>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Fills container.SysComments, which PostProcess later indexes by ObjectId. Only
        /// ComparisonReadDelegateList uses it, which matches PostProcess skipping the two
        /// navigation modes.
        /// </summary>
        private void _readSysComments(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysComment>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Used only by NavigationReadDelegateList, as are the collation, linked server, server
        /// principal and system procedure readers that follow it.
        /// </summary>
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

        /// <summary>
        /// Shared by all three delegate lists, as are the user, primary key, unique, foreign key,
        /// view, statistics, index, column, type and DML trigger readers.
        /// </summary>
        private void _readSysTables(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysTable>.ReadObjects(Container, DataReader);
        }

        private void _readSysExtendedProperties(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExtendedProperty>.ReadObjects(Container, DataReader);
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

        private void _readSysReplicationFilterProcedures(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysReplicationFilterProcedure>.ReadObjects(Container, DataReader);
        }

        private void _readSysViews(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysView>.ReadObjects(Container, DataReader);
        }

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
        /// In StorageObjectNavigationReadDelegateList this reader comes last, after types, while in
        /// the other two lists it comes straight after the table function reader.
        /// </summary>
        private void _readSysDMLTriggers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysDmlTrigger>.ReadObjects(Container, DataReader);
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

        private void _readSysStatisticsCollections(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysStatistics>.ReadObjects(Container, DataReader);
        }

        private void _readSysIndexes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysIndex>.ReadObjects(Container, DataReader);
        }

        private void _readSysDatabasePermissions(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysPermission>.ReadObjects(Container, DataReader);
        }

        private void _readSysColumns(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysColumn>.ReadObjects(Container, DataReader);
        }

        private void _readSysParameters(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysParameter>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// The element type read here is SysFileGroup, and all lists register it under
        /// DatabaseObjectSubClass.FileGroup.
        /// </summary>
        private void _readSysDataSpaces(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysFileGroup>.ReadObjects(Container, DataReader);
        }

        private void _readSysUserDefinedTypes(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysType>.ReadObjects(Container, DataReader);
        }

        private void _readSysRoleMembers(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysRoleMember>.ReadObjects(Container, DataReader);
        }

        /// <summary>
        /// Together with _readSysExecutableColumnDependencies, this reader is used only in
        /// ComparisonReadDelegateList, where the two are the final entries.
        /// </summary>
        private void _readSysExecutableDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableDependency>.ReadObjects(Container, DataReader);
        }

        private void _readSysExecutableColumnDependencies(IDataReader DataReader, SchemaContainer Container)
        {
            SchemaObjectReader<SysExecutableColumnDependency>.ReadObjects(Container, DataReader);
        }
        #endregion

        /// <summary>
        /// Builds a new 35-entry array on every get, so a caller that changes the array does not
        /// affect later calls. It leaves out the server-level readers (databases, collations,
        /// linked servers, server principals, system procedures and their parameters). It is the
        /// only list with the SysComments and executable dependency readers. Without SysComments
        /// here, PostProcess would have no modules to match and would throw at the first element
        /// still marked for lookup.
        /// </summary>
        internal override SchemaReadObjectType[] ComparisonReadDelegateList
        {
            get
            {
                // Each entry pairs one reader method with the subclass it produces; the same
                // method can sit in several lists because the methods keep no state between calls.
                return new[]
                       {
                           new SchemaReadObjectType(_readSysDatabaseProperties, DatabaseObjectSubClass.DatabaseProperty),
                           new SchemaReadObjectType(_readSysComments, DatabaseObjectSubClass.SqlServer2000ModuleDefinition),
                           new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
                           new SchemaReadObjectType(_readSysDatabaseRoles, DatabaseObjectSubClass.DatabaseRole),
                           new SchemaReadObjectType(_readSysApplicationRoles, DatabaseObjectSubClass.ApplicationRole),
                           new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table),
                           new SchemaReadObjectType(_readSysExtendedProperties, DatabaseObjectSubClass.ExtendedProperty),
                           new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
                           new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule),
                           new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
                           new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
                           new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
                           new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
                           new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
                           new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
                           new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
                           new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
                           new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
                           new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
                           new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
                           new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
                           new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
                           new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
                           new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
                           new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
                           new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
                           new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
                           new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
                           new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
                           new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter),
                           new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
                           new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
                           new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember),
                           new SchemaReadObjectType(_readSysExecutableDependencies, DatabaseObjectSubClass.ExecutableDependency),
                           new SchemaReadObjectType(_readSysExecutableColumnDependencies, DatabaseObjectSubClass.ExecutableColumnDependency)
                       };
            }
        }

        /// <summary>
        /// Returns a fresh 40-entry array. Compared with the comparison list, it adds the
        /// server-level readers right after the database properties entry, and it drops SysComments
        /// and both dependency readers. So no SysComments rows are read in this mode, which fits
        /// PostProcess skipping it.
        /// </summary>
        internal override SchemaReadObjectType[] NavigationReadDelegateList
        {
            get
            {
                return new[]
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
                           new SchemaReadObjectType(_readSysStandaloneDefaults, DatabaseObjectSubClass.Default),
                           new SchemaReadObjectType(_readSysStandaloneRules, DatabaseObjectSubClass.Rule),
                           new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
                           new SchemaReadObjectType(_readSysCheckConstraints, DatabaseObjectSubClass.CheckConstraint),
                           new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
                           new SchemaReadObjectType(_readSysDefaultConstraints, DatabaseObjectSubClass.DefaultConstraint),
                           new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
                           new SchemaReadObjectType(_readSysStoredProcedures, DatabaseObjectSubClass.StoredProcedure),
                           new SchemaReadObjectType(_readSysReplicationFilterProcedures, DatabaseObjectSubClass.ReplicationFilterProcedure),
                           new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
                           new SchemaReadObjectType(_readSysScalarFunctions, DatabaseObjectSubClass.ScalarFunction),
                           new SchemaReadObjectType(_readSysInlineTableFunctions, DatabaseObjectSubClass.InlineTableFunction),
                           new SchemaReadObjectType(_readSysTableFunctions, DatabaseObjectSubClass.TableFunction),
                           new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger),
                           new SchemaReadObjectType(_readSysUserDefinedTypeDefaultBindings, DatabaseObjectSubClass.TypeDefaultBinding),
                           new SchemaReadObjectType(_readSysUserDefinedTypeRuleBindings, DatabaseObjectSubClass.TypeRuleBinding),
                           new SchemaReadObjectType(_readSysColumnDefaultBindings, DatabaseObjectSubClass.ColumnDefaultBinding),
                           new SchemaReadObjectType(_readSysColumnRuleBindings, DatabaseObjectSubClass.ColumnRuleBinding),
                           new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
                           new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
                           new SchemaReadObjectType(_readSysDatabasePermissions, DatabaseObjectSubClass.Permission),
                           new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
                           new SchemaReadObjectType(_readSysParameters, DatabaseObjectSubClass.Parameter),
                           new SchemaReadObjectType(_readSysDataSpaces, DatabaseObjectSubClass.FileGroup),
                           new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
                           new SchemaReadObjectType(_readSysRoleMembers, DatabaseObjectSubClass.RoleMember)
                       };
            }
        }

        /// <summary>
        /// Returns a fresh 11-entry array limited to users, tables, primary key, unique and foreign
        /// key constraints, views, statistics, indexes, columns, types and DML triggers. Check and
        /// default constraints, bindings, modules, permissions and parameters are not read in this
        /// mode.
        /// </summary>
        internal override SchemaReadObjectType[] StorageObjectNavigationReadDelegateList
        {
            get
            {
                return new[]
                       {
                           new SchemaReadObjectType(_readSysDatabaseUsers, DatabaseObjectSubClass.DatabaseUser),
                           new SchemaReadObjectType(_readSysTables, DatabaseObjectSubClass.Table),
                           new SchemaReadObjectType(_readSysPrimaryKeyConstraints, DatabaseObjectSubClass.PrimaryKeyConstraint),
                           new SchemaReadObjectType(_readSysUniqueConstraints, DatabaseObjectSubClass.UniqueConstraint),
                           new SchemaReadObjectType(_readSysForeignKeyConstraints, DatabaseObjectSubClass.ForeignKeyConstraint),
                           new SchemaReadObjectType(_readSysViews, DatabaseObjectSubClass.View),
                           new SchemaReadObjectType(_readSysStatisticsCollections, DatabaseObjectSubClass.Statistics),
                           new SchemaReadObjectType(_readSysIndexes, DatabaseObjectSubClass.Index),
                           new SchemaReadObjectType(_readSysColumns, DatabaseObjectSubClass.Column),
                           new SchemaReadObjectType(_readSysUserDefinedTypes, DatabaseObjectSubClass.Type),
                           new SchemaReadObjectType(_readSysDMLTriggers, DatabaseObjectSubClass.DmlTrigger)
                       };
            }
        }

        /// <summary>
        /// Replaces lookup markers with module text. Take a view with ObjectMajorId 42 and
        /// Definition "!LOOKUP", and a SysComments row with ObjectId 42, IsEncrypted false and Text
        /// "CREATE VIEW v AS SELECT 1": the view ends with that text as its Definition. If the row
        /// were encrypted, Definition would become string.Empty instead.
        /// </summary>
        protected override void PostProcess(SchemaContainer container)
        {
            // Runs for Comparison, DatabaseNavigation and any other mode except the two navigation
            // modes, whose delegate lists never read SysComments.
            if (Mode != ContainerMode.Navigation && Mode != ContainerMode.StorageObjectNavigation)
            {
                // Module definitions are read separately on SQL Server 2000 and must be attached to their objects.
                OnPostProcessing(new PostProcessingEvent(Strings.SqlServer2000SchemaReader_Attaching_module_definitions));

                // Create a hash table for fast lookup
                var modules = new Dictionary<int, SysComment>(container.SysComments.Count);

                // Dictionary.Add throws ArgumentException if two SysComments rows share an
                // ObjectId, so each object id may appear at most once in that collection.
                foreach (var module in container.SysComments)
                {
                    modules.Add(module.ObjectId, module);
                }

                // Visits every element in the container, not only modules. An element is left
                // untouched if it is not an IDefinableObject, or if its Definition is anything
                // other than the exact, case-sensitive marker "!LOOKUP".
                foreach (var element in container)
                {
                    if (element is IDefinableObject)
                    {
                        var definable = element as IDefinableObject;

                        if (definable.Definition == "!LOOKUP")
                        {
                            // The key is the element's ObjectMajorId, which is matched against the
                            // ObjectId that keyed each SysComments row.
                            if (modules.ContainsKey(element.ObjectMajorId))
                            {
                                var module = modules[element.ObjectMajorId];

                                if (module != null)
                                {
                                    // An encrypted module gets an empty definition rather than its
                                    // stored Text, and this still clears the marker.
                                    definable.Definition = module.IsEncrypted ? string.Empty : module.Text;
                                }
                                else
                                {
                                    throw new SchemaLoadWarningException
                                        (string.Format(CultureInfo.CurrentCulture, Strings.SqlServer2000SchemaReader_Could_not_locate_a_definition_for__0_,
                                                       element.ObjectName), Source);
                                }
                            }
                            else
                            {
                                // A marked element with no matching SysComments row stops the
                                // whole pass with a SchemaLoadWarningException that names the
                                // object and carries Source. Elements later in the enumeration
                                // keep their "!LOOKUP" marker, while those already handled keep
                                // their new text.
                                throw new SchemaLoadWarningException
                                    (string.Format(CultureInfo.CurrentCulture, Strings.SqlServer2000SchemaReader_Could_not_locate_a_definition_for__0_,
                                                   element.ObjectName), Source);
                            }
                        }
                    }
                }
            }
        }
    }
}
