using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;

namespace Garvibex.SchemaEngine.Container
{

    /// <summary>
    /// Contains all the major indexes of a Container.
    /// </summary>
    internal class ContainerIndexes
    {
        /// <summary>
        /// Contains cached counts of the different object types the database holds.
        /// </summary>
        internal int[] ObjectTypeCounts { get; private set; }

        /// <summary>
        /// Contains objects keyed by class, schema ID and name, compared case-insensitively.
        /// </summary>
        public Dictionary<string, SysEntry> ObjectClassesAndNames { get; private set; }

        /// <summary>
        /// Contains objects keyed by class, schema ID and name, compared case-sensitively.
        /// </summary>
        public Dictionary<string, SysEntry> ObjectClassesAndNamesCaseSensitive
            { get; private set; }

        /// <summary>
        /// Contains objects keyed by class and major ID.
        /// </summary>
        public Dictionary<string, SysEntry> ObjectClassesAndMajorIDs { get; private set; }

        /// <summary>
        /// Contains objects keyed by class, major ID and minor ID.
        /// </summary>
        public Dictionary<string, SysEntry> ObjectClassesMajorAndMinorIDs { get; private set; }

        /// <summary>
        /// Contains full text indexes keyed by the major ID of their object.
        /// </summary>
        public Dictionary<int, SysFullTextIndex> ObjectFullTextIndexes { get; private set; }

        /// <summary>
        /// Contains columns keyed by the major ID of their object.
        /// </summary>
        public MultipleEntryHashList<SysColumn> ObjectColumns { get; private set; }

        /// <summary>
        /// Contains parameters keyed by the major ID of their object.
        /// </summary>
        public MultipleEntryHashList<SysParameter> ObjectParameters { get; private set; }

        /// <summary>
        /// Contains indexes keyed by the major ID of their object.
        /// </summary>
        public MultipleEntryHashList<SysIndexObject> ObjectIndexes { get; private set; }

        /// <summary>
        /// Contains role memberships keyed by the member principal ID.
        /// </summary>
        public MultipleEntryHashList<SysRoleMember> RoleMembers { get; private set; }

        /// <summary>
        /// Contains attachable properties keyed by the major ID of their object.
        /// </summary>
        public MultipleEntryHashList<SysAttachableProperty> ObjectProperties { get; private set; }

        /// <summary>
        /// Contains constraints keyed by the major ID of their parent object.
        /// </summary>
        public MultipleEntryHashList<SysConstraint> ObjectConstraints { get; private set; }

        /// <summary>
        /// Contains a collection of objects that have been assigned a owner within a database.
        /// </summary>
        public MultipleEntryHashList<SysEntry> PrincipalOwnedObjects { get; private set; }

        /// <summary>
        /// Contains a map of executable dependencies belonging to this object.
        /// </summary>
        public MultipleEntryHashList<SysExecutableDependency> ExecutableDependencies { get; private set; }

        /// <summary>
        /// Contains a map of executable dependencies referring to members of this object,
        /// keyed by referenced ID.
        /// </summary>
        public MultipleEntryHashList<SysExecutableDependency> InboundExecutableDependencies { get; private set; }

        /// <summary>
        /// Contains a map of executable column dependencies referring to members of another object,
        /// keyed by referenced ID and column.
        /// </summary>
        public MultipleEntryHashList<SysExecutableColumnDependency> InboundExecutableColumnDependencies
        {
            get;
            private set; 
        }

        /// <summary>
        /// Contains a map of executable column dependencies referring to members of this object,
        /// keyed by referencing ID.
        /// </summary>
        public MultipleEntryHashList<SysExecutableColumnDependency> ExecutableColumnDependencies
        {
            get;
            private set;
        }

        /// <summary>
        /// Contains a map of executable XML collection dependencies belonging to this object.
        /// </summary>
        public MultipleEntryHashList<SysExecutableXmlCollectionDependency> ExecutableXmlCollectionDependencies
        {
            get;
            private set;
        }

        /// <summary>
        /// Contains a collection of objects that have been assigned a binding to a specific schema.
        /// </summary>
        public MultipleEntryHashList<SysBinding> ObjectBindings { get; private set; }

        /// <summary>
        /// Contains objects keyed by their subclass.
        /// </summary>
        public MultipleEntryHashList<SysEntry> TypedObjects { get; private set; }

        /// <summary>
        /// Contains columns keyed by their user type ID.
        /// </summary>
        public MultipleEntryHashList<SysColumn> TypeColumns { get; private set; }

        /// <summary>
        /// Contains objects keyed by the major ID of their parent object.
        /// </summary>
        public MultipleEntryHashList<SysEntry> ParentedObjects { get; private set; }

        /// <summary>
        /// Contains objects keyed by their name, ignoring case.
        /// </summary>
        public MultipleEntryHashList<SysEntry> ObjectNames { get; private set; }

        /// <summary>
        /// Contains assembly files keyed by the major ID of their assembly.
        /// </summary>
        public MultipleEntryHashList<SysAssemblyFile> AssemblyFiles { get; private set; }

        /// <summary>
        /// Contains a list of objects that are backed by an assembly.
        /// </summary>
        public MultipleEntryHashList<IAssemblyEntry> AssemblyObjects { get; private set; }

        /// <summary>
        /// Contains a list of foreign key constraints keyed by the referenced object ID.
        /// </summary>
        public MultipleEntryHashList<SysForeignKeyConstraint> InboundForeignKeys { get; private set; }

        /// <summary>
        /// Contains a list of system stored procedure parameters.
        /// </summary>
        public MultipleEntryHashList<SysSystemProcedureParameter> SystemStoredProcedureParameters { get; private set; }

        /// <summary>
        /// Contains a list of user system stored procedure parameters.
        /// </summary>
        public MultipleEntryHashList<SysUserSystemProcedureParameter>
            UserSystemStoredProcedureParameters { get; private set; }

        /// <summary>
        /// Contains a list of user permissions.
        /// </summary>
        public MultipleEntryHashList<SysPermission> UserPermissions { get; private set; } 

        /// <summary>
        /// Gets the object ID of a system stored procedure parameter as its hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The entry's hash code.</returns>
        private static int GetSystemProcedureParameterHashCode(SysSystemProcedureParameter entry)
        {
            return entry.ObjectID;
        }

        /// <summary>
        /// Gets the object ID of a user system stored procedure parameter as its hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The entry's hash code.</returns>
        private static int GetUserSystemProcedureParameterHashCode(SysUserSystemProcedureParameter entry)
        {
            return entry.ObjectID;
        }

        /// <summary>
        /// Retrieves the grantee principal ID of a permission.
        /// </summary>
        /// <param name="entry">The permission to retrieve the grantee from.</param>
        /// <returns>The ID of the principal the permission was granted to.</returns>
        private static int GetPermissionGrantee(SysPermission entry)
        {
            return entry.GranteePrincipalID;
        }

        /// <summary>
        /// Retrieves the subclass hash code for a given SysEntry.
        /// </summary>
        /// <param name="entry">The SysEntry to retrieve a hash code from based on the SysEntry's subclass.</param>
        /// <returns>The hash code retrieved for the subclass of the specified SysEntry.</returns>
        private static int GetSubClassHashCode(SysEntry entry)
        {
            return (int)entry.ObjectSubClass;
        }

        /// <summary>
        /// Retrieves the user type ID of a column as its hash code.
        /// </summary>
        /// <param name="column">The column to retrieve a hash code from.</param>
        /// <returns>The user type ID of the column.</returns>
        private static int GetColumnTypeHashCode(SysColumn column)
        {
            return column.UserTypeID;
        }

        /// <summary>
        /// Retrieves the case-insensitive hash code of the name of a given SysEntry.
        /// </summary>
        /// <param name="entry">The SysEntry to retrieve a hash code from.</param>
        /// <returns>The hash code of the entry's name.</returns>
        private static int GetSysEntryNameHashCode(SysEntry entry)
        {
            return StringComparer.OrdinalIgnoreCase.GetHashCode(entry.ObjectName);
        }

        /// <summary>
        /// Retrieves the major ID of a given SysEntry as its hash code.
        /// </summary>
        /// <param name="entry">The SysEntry to retrieve a hash code from.</param>
        /// <returns>The major ID of the entry.</returns>
        private static int GetSysEntryHashCode(SysEntry entry)
        {
            return entry.ObjectMajorId;
        }

        /// <summary>
        /// Retrieves the assembly ID of an assembly backed entry as its hash code.
        /// </summary>
        /// <param name="entry">The entry to retrieve a hash code from.</param>
        /// <returns>The assembly ID of the entry.</returns>
        private static int GetClrSysEntryAssemblyHashCode(IAssemblyEntry entry)
        {
            return entry.AssemblyId;
        }

        /// <summary>
        /// Gets the entry's reference id as a hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The hash code of the entry.</returns>
        private static int GetReferencedSysEntryHashCode(SysExecutableDependency entry)
        {
            return entry.ReferencedID;
        }

        /// <summary>
        /// Retrieves the owning principal ID of a given SysEntry as its hash code.
        /// </summary>
        /// <param name="entry">The SysEntry to retrieve a hash code from.</param>
        /// <returns>The principal ID of the entry.</returns>
        private static int GetSysEntryPrincipalHashCode(SysEntry entry)
        {
            return entry.ObjectPrincipalId;
        }

        /// <summary>
        /// Retrieves the parent object's major ID of a given SysEntry as its hash code.
        /// </summary>
        /// <param name="entry">The SysEntry to retrieve a hash code from.</param>
        /// <returns>The parent object's major ID of the entry.</returns>
        private static int GetSysEntryParentHashCode(SysEntry entry)
        {
            return entry.ParentObjectMajorId;
        }

        /// <summary>
        /// Gets the entry's reference id as a hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The hash code of the entry.</returns>
        private static int GetInboundForeignKeyHashCode(SysForeignKeyConstraint entry)
        {
            return entry.ReferencedObjectID;
        }

        /// <summary>
        /// Gets the column dependency's hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The hash code of the entry.</returns>
        private static int GetColumnDependencyHashCode(SysExecutableColumnDependency entry)
        {
            return entry.GetStorageHashCode();
        }

        /// <summary>
        /// Gets the referencing ID of this dependendcy.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The referencing ID of the entry.</returns>
        private static int GetReferencingColumnDependencyHashCode(SysExecutableColumnDependency entry)
        {
            return entry.ReferencingID;
        }

        /// <summary>
        /// Gets the XML collection dependency's hash code.
        /// </summary>
        /// <param name="entry">The entry to get the hash code from.</param>
        /// <returns>The hash code of the entry.</returns>
        private static int GetXmlDependencyHashCode(SysExecutableXmlCollectionDependency entry)
        {
            return entry.ReferencingID;
        }

        /// <summary>
        /// Retrieves the member principal ID of a role membership as its hash code.
        /// </summary>
        /// <param name="roleMember">The SysRoleMember to retrieve a hash code from.</param>
        /// <returns>The member principal ID of the role membership.</returns>
        private static int GetSysRoleMemberHashCode(SysRoleMember roleMember)
        {
            return roleMember.MemberPrincipalID;
        }

        /// <summary>
        /// Initializes a new instance of the ContainerIndexes class.
        /// </summary>
        /// <param name="container">The Container to build indexes on.</param>
        /// <param name="isDatabaseDirect">if set to <c>true</c> would be constructed directly from the database.</param>
        [System.ComponentModel.Localizable(false)]
        public ContainerIndexes(SchemaContainer container, bool isDatabaseDirect)
            : this()
        {
            // SQL Server 2000 has no separate schema objects, so each database user gets a
            // synthetic schema whose ID equals its principal ID. This happens only when reading
            // directly from the database, and it runs before the indexing loop so those schemas
            // are indexed like any other entry.
            if (container.ServerVersion == DatabaseServerVersion.SqlServer2000 && isDatabaseDirect)
            {
                // Sql Server 2000, load synthetic schemas
                container.OfType<SysDatabaseUser>().Select(
                    user => CreateSchemaForPrincipal(container, user)).Each(container.Add);
            }

            // Every entry, including the synthetic schemas added above, passes through
            // AddEntryToIndexes exactly once. The constructor builds the indexes in a single pass
            // and never clears them.
            foreach (var entry in container)
            {
                AddEntryToIndexes(container, entry);
            }
        }

        private void AddEntryToIndexes(SchemaContainer container, SysEntry se)
        {
            // The array has one slot per DatabaseObjectSubClass value and is indexed by the enum's
            // integer value. This assumes the enum values run contiguously from zero, otherwise a
            // subclass value at or above the count overflows the array.
            ObjectTypeCounts[(int)se.ObjectSubClass] = (ObjectTypeCounts[(int)se.ObjectSubClass]) + 1;

            // Assembly-backed objects are added here, before the type dispatch, so they are also
            // indexed by HandleSpecificTypeAddition and TypedObjects where those apply.
            var assemblyEntry = se as IAssemblyEntry;
            if (assemblyEntry != null)
            {
                AssemblyObjects.Add(assemblyEntry);
            }

            var permission = se as SysPermission;
            if (permission != null)
            {
                UserPermissions.Add(permission);
            }

            // These entries must be worked on, at least in certain contexts:
            // ReSharper disable MergeCastWithTypeCheck
            if (!(se is SysSystemStoredProcedure) && !(se is SysUserSystemStoredProcedure))
                // ReSharper restore MergeCastWithTypeCheck
            {
                // System and user system stored procedures skip the per-type indexes entirely,
                // including the class/name and class/major-ID keys. They are still counted, and
                // they still reach TypedObjects and ObjectNames below.
                HandleSpecificTypeAddition(container, se);
            }

            // ReSharper disable MergeCastWithTypeCheck
            if (!((se is SysComment) || (se is SysParameter) || (se is SysColumn) || (se is SysUserSystemProcedureParameter)
                || (se is SysSystemProcedureParameter) || (se is SysRoleMember) || (se is SysAssemblyFile)
                || (se is SysBinding) || (se is SysExecutableDependency) || (se is SysExecutableColumnDependency)
                // ReSharper restore MergeCastWithTypeCheck
                || (se is SysExecutableXmlCollectionDependency)))
            {
                // Only standalone objects go into TypedObjects. Sub-entries such as columns,
                // parameters, comments, role members, bindings and dependency rows are left out,
                // so lookups by subclass return objects only.
                TypedObjects.Add(se);
                // ReSharper disable MergeCastWithTypeCheck
                if (!((se is SysServerPrincipal) || (se is SysDatabasePrincipal)))
                    // ReSharper restore MergeCastWithTypeCheck
                {
                    // Principals are kept out of the name index, so name lookups do not return
                    // users, roles or logins that share a name with an object.
                    ObjectNames.Add(se);
                }
            }
        }

        /// <summary>
        /// Every index is created empty here before any entry is added. The public constructor
        /// chains to this one, so no index is ever null during indexing.
        /// </summary>
        private ContainerIndexes()
        {
            UserPermissions = new MultipleEntryHashList<SysPermission>(GetPermissionGrantee);
            UserSystemStoredProcedureParameters = new MultipleEntryHashList<SysUserSystemProcedureParameter>(
                GetUserSystemProcedureParameterHashCode);
            SystemStoredProcedureParameters = new MultipleEntryHashList<SysSystemProcedureParameter>(
                GetSystemProcedureParameterHashCode);
            InboundForeignKeys = new MultipleEntryHashList<SysForeignKeyConstraint>(GetInboundForeignKeyHashCode);
            AssemblyObjects = new MultipleEntryHashList<IAssemblyEntry>(GetClrSysEntryAssemblyHashCode);
            AssemblyFiles = new MultipleEntryHashList<SysAssemblyFile>(GetSysEntryHashCode);
            ObjectNames = new MultipleEntryHashList<SysEntry>(GetSysEntryNameHashCode);
            ParentedObjects = new MultipleEntryHashList<SysEntry>(GetSysEntryParentHashCode);
            // The integer arguments are initial capacities passed to MultipleEntryHashList. They
            // only size the lists and do not limit how many entries can be added.
            TypeColumns = new MultipleEntryHashList<SysColumn>(64, GetColumnTypeHashCode);
            TypedObjects = new MultipleEntryHashList<SysEntry>(64, GetSubClassHashCode);
            ObjectBindings = new MultipleEntryHashList<SysBinding>(16, GetSysEntryHashCode);
            ExecutableXmlCollectionDependencies = new MultipleEntryHashList<SysExecutableXmlCollectionDependency>(
                GetXmlDependencyHashCode);
            ExecutableColumnDependencies = new MultipleEntryHashList<SysExecutableColumnDependency>(
                GetReferencingColumnDependencyHashCode);
            InboundExecutableColumnDependencies = new MultipleEntryHashList<SysExecutableColumnDependency>(
                GetColumnDependencyHashCode);
            InboundExecutableDependencies = new MultipleEntryHashList<SysExecutableDependency>(GetReferencedSysEntryHashCode);
            ExecutableDependencies = new MultipleEntryHashList<SysExecutableDependency>(GetSysEntryHashCode);
            PrincipalOwnedObjects = new MultipleEntryHashList<SysEntry>(GetSysEntryPrincipalHashCode);
            ObjectConstraints = new MultipleEntryHashList<SysConstraint>(GetSysEntryParentHashCode);
            ObjectProperties = new MultipleEntryHashList<SysAttachableProperty>(GetSysEntryHashCode);
            RoleMembers = new MultipleEntryHashList<SysRoleMember>(32, GetSysRoleMemberHashCode);
            ObjectIndexes = new MultipleEntryHashList<SysIndexObject>(GetSysEntryHashCode);
            ObjectParameters = new MultipleEntryHashList<SysParameter>(GetSysEntryHashCode);
            ObjectColumns = new MultipleEntryHashList<SysColumn>(GetSysEntryHashCode);
            ObjectFullTextIndexes = new Dictionary<int, SysFullTextIndex>();
            ObjectClassesMajorAndMinorIDs = new Dictionary<string, SysEntry>();
            ObjectClassesAndMajorIDs = new Dictionary<string, SysEntry>();
            // The same key string goes into both name dictionaries. Only the comparer differs, so
            // objects whose names differ only in case collapse to one entry here but stay distinct
            // in the case-sensitive map.
            ObjectClassesAndNames = new Dictionary<string, SysEntry>(StringComparer.OrdinalIgnoreCase);
            ObjectClassesAndNamesCaseSensitive = new Dictionary<string, SysEntry>();
            // The count array is sized from the number of enum values. ObjectTypeCounts depends on
            // this sizing, so adding a subclass value without keeping the values contiguous from
            // zero breaks counting.
            Array values = Enum.GetValues(typeof(DatabaseObjectSubClass));
            ObjectTypeCounts = new int[values.Length];
        }

        private void HandleSpecificTypeAddition(SchemaContainer container, SysEntry se)
        {
            // The checks below are an ordered type dispatch where each branch returns. A type that
            // derives from a type tested later is handled only by the first matching branch, so
            // reordering these checks changes which index an entry lands in.
            var sysSystemProcedure = se as SysSystemProcedureParameter;
            if (sysSystemProcedure != null)
            {
                SystemStoredProcedureParameters.Add(sysSystemProcedure);
                return;
            }

            var sysUserSystemProcedure = se as SysUserSystemProcedureParameter;
            if (sysUserSystemProcedure != null)
            {
                UserSystemStoredProcedureParameters.Add(sysUserSystemProcedure);
                return;
            }

            var column = se as SysColumn;
            if (column != null)
            {
                ObjectColumns.Add(column);
                TypeColumns.Add(column);

                // We need to manually add these two because the main loop won't add them, as they're not objects

                try
                {
                    // Columns return before HandleCommonObject, so they are keyed by class, major
                    // and minor ID here instead. A duplicate key makes Dictionary.Add throw, and
                    // the exception is rethrown with the entry text to show which row collided.
                    ObjectClassesMajorAndMinorIDs.Add(ObjectIndexString(se.ObjectClass, se.ObjectMajorId, se.ObjectMinorId), column);
                }
                catch (ArgumentException ex)
                {
                    throw new ArgumentException(
                        "Could not add entry to the classes, major and minor IDs dictionary. Entry = " + se, ex);
                }

                return;
            }
            
            var sysParameter = se as SysParameter;
            if (sysParameter != null)
            {
                ObjectParameters.Add(sysParameter);

                // Ditto to this
                try
                {
                    // Parameters also bypass HandleCommonObject, so they need this
                    // class/major/minor key for the same reason as columns. A duplicate key fails
                    // the whole build.
                    ObjectClassesMajorAndMinorIDs.Add(
                        ObjectIndexString(se.ObjectClass, se.ObjectMajorId, se.ObjectMinorId), sysParameter);
                }
                catch (ArgumentException ex)
                {
                    throw new ArgumentException(
                        "Could not add entry to the classes, major and minor IDs dictionary. Entry = " + se, ex);
                }

                return;
            }

            var indexObject = se as SysIndexObject;
            if (indexObject != null)
            {
                // Index objects get their own handling because statistics that belong to an index
                // must not be indexed a second time next to that index.
                HandleIndexObject(se, indexObject);
                return;
            }

            var roleMember = se as SysRoleMember;
            if (roleMember != null)
            {
                RoleMembers.Add(roleMember);
                return;
            }

            var assemblyFile = se as SysAssemblyFile;
            if (assemblyFile != null)
            {
                AssemblyFiles.Add(assemblyFile);
                return;
            }

            var property = se as SysAttachableProperty;
            if (property != null)
            {
                ObjectProperties.Add(property);
                return;
            }

            var bindingEntry = se as SysBinding;
            if (bindingEntry != null)
            {
                ObjectBindings.Add(bindingEntry);
                return;
            }

            var columnDependency = se as SysExecutableColumnDependency;
            // Dependency rows are indexed only in Comparison mode. In other modes they fall
            // through to the end of this method, where the isDependencyElement checks in
            // HandleCommonObject keep them out of the key dictionaries.
            if (columnDependency != null && container.Mode == ContainerMode.Comparison)
            {
                // A column dependency goes into two lists with different keys. One is keyed by
                // referencing ID for outbound lookups, and the other by GetStorageHashCode for
                // lookups by referenced object and column.
                ExecutableColumnDependencies.Add(columnDependency);
                InboundExecutableColumnDependencies.Add(columnDependency);
                return;
            }

            var executableDependency = se as SysExecutableDependency;
            if (executableDependency != null && container.Mode == ContainerMode.Comparison)
            {
                // Each executable dependency is indexed twice, once by the referencing object's
                // major ID and once by the referenced ID, so it can be looked up from either end.
                ExecutableDependencies.Add(executableDependency);
                InboundExecutableDependencies.Add(executableDependency);
                return;
            }

            var xmlDependency = se as SysExecutableXmlCollectionDependency;
            if (xmlDependency != null && container.Mode == ContainerMode.Comparison)
            {
                ExecutableXmlCollectionDependencies.Add(xmlDependency);
                return;
            }

            // These entry kinds are excluded from the parent, owner and key dictionaries. Only the
            // remaining objects are registered by class/name and class/major ID.
            if (!(se is SysComment || se is SysCollation || se is SysLinkedServer
                || se is SysDatabaseEntry || se is SysServerPrincipal))
            {
                HandleCommonObject(container, se);
            }
        }

        private void HandleIndexObject(SysEntry se, SysIndexObject indexObject)
        {
            var stat = se as SysStatistics;
            if (stat != null)
            {
                // Statistics that back an index share the index's identity, so adding them would
                // duplicate the index's class/major/minor key and make Add throw. Only standalone
                // statistics are indexed.
                if (!(stat.IsIndexStatistics))
                {
                    ObjectIndexes.Add(stat);
                    try
                    {
                        ObjectClassesMajorAndMinorIDs.Add(
                            ObjectIndexString(indexObject.ObjectClass, indexObject.ObjectMajorId, 
                            indexObject.ObjectMinorId), stat);
                    }
                    catch (ArgumentException ex)
                    {
                        throw new ArgumentException(
                            "Could not add entry to the classes, major and minor IDs dictionary. Entry = " + se, ex);
                    }
                }
            }
            else
            {
                ObjectIndexes.Add(indexObject);
                try
                {
                    ObjectClassesMajorAndMinorIDs.Add(
                        ObjectIndexString(indexObject.ObjectClass, indexObject.ObjectMajorId,
                        indexObject.ObjectMinorId), indexObject);
                }
                catch (ArgumentException ex)
                {
                    throw new ArgumentException(
                        "Could not add entry to the classes, major and minor IDs dictionary. Entry = " + se, ex);
                }
            }
        }

        private void HandleCommonObject(SchemaContainer container, SysEntry se)
        {
            // Zero or a negative value means the entry has no parent object, so it stays out of
            // the parent index.
            if (se.ParentObjectMajorId > 0)
            {
                ParentedObjects.Add(se);
            }

            // Owner lookup is built only in Comparison mode, and only for entries with a positive
            // principal ID.
            if (se.ObjectPrincipalId > 0 && container.Mode == ContainerMode.Comparison)
            {
                PrincipalOwnedObjects.Add(se);
            }

            var foreignKey = se as SysForeignKeyConstraint;
            if (foreignKey != null)
            {
                InboundForeignKeys.Add(foreignKey);
            }

            var constraint = se as SysConstraint;
            if (constraint != null)
            {
                ObjectConstraints.Add(constraint);
            }

            var fullTextIndex = se as SysFullTextIndex;
            if (fullTextIndex != null)
            {
                // Full text indexes are keyed by the major ID of their table. A second full text
                // index with the same major ID makes Add throw an ArgumentException that is not
                // wrapped.
                ObjectFullTextIndexes.Add(se.ObjectMajorId, fullTextIndex);
            }

            bool isDependencyElement = se is SysExecutableXmlCollectionDependency
                || se is SysExecutableColumnDependency || se is SysExecutableDependency;

            // Full text indexes are kept out of the name maps because they are reached through
            // ObjectFullTextIndexes. Dependency rows are not named objects.
            if (fullTextIndex == null && !isDependencyElement)
            {
                try
                {
                    var key = ObjectIndexString(se.ObjectClass, se.ObjectSchemaId, se.ObjectName);
                    // The indexer assignment overwrites silently on a duplicate key, so the last
                    // entry with a given class, schema and name wins, and the try block does not
                    // catch duplicates here. In the case-insensitive map, names that differ only
                    // by case also replace each other.
                    ObjectClassesAndNames[key] = se;
                    ObjectClassesAndNamesCaseSensitive[key] = se;
                }
                catch (ArgumentException ex)
                {
                    throw new ArgumentException(
                        "Could not add entry to the classes and names dictionary. Entry = " + se, ex);
                }
            }

            if (!isDependencyElement)
            {
                try
                {
                    // Unlike the name maps, Add makes a duplicate class and major ID throw, which
                    // aborts the whole index build with the offending entry in the message.
                    ObjectClassesAndMajorIDs.Add(ObjectIndexString(se.ObjectClass, se.ObjectMajorId), se);
                }
                catch (ArgumentException ex)
                {
                    throw new ArgumentException(
                        "Could not add entry to the classes and major IDs dictionary. Entry = " + se, ex);
                }
            }
        }

        /// <summary>
        /// Creates a synthetic schema for the principal.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="principalObject">The principal object.</param>
        /// <returns>The synthetic schema.</returns>
        private static SysSchema CreateSchemaForPrincipal(SchemaContainer container, SysDatabasePrincipal principalObject)
        {
            // Both the schema ID and the owner principal ID are taken from the user's principal
            // ID. The synthetic schema's ID therefore equals the ID of the user it stands for.
            return new SysSchema
            {
                Container = container, Name = principalObject.Name,
                SchemaID = principalObject.PrincipalId, PrincipalID = principalObject.PrincipalId
            };
        }

        internal static string ObjectIndexString(DatabaseObjectClass objectClass, int objectMajorId)
        {
            // The key is built with the invariant culture so it does not vary with the thread
            // culture. For example, class 1 with major ID 245575913 gives "1.245575913".
            return ((int)objectClass).ToString(CultureInfo.InvariantCulture) + "."
                + objectMajorId.ToString(CultureInfo.InvariantCulture);
        }

        internal static string ObjectIndexString(DatabaseObjectClass objectClass, int objectMajorId, int objectMinorId)
        {
            // This key adds the minor ID, for example "1.245575913.3" for the third column of that
            // object. The parts are joined with dots, and integers cannot contain a dot, so the
            // parts stay unambiguous.
            return ((int)objectClass).ToString(CultureInfo.InvariantCulture) + "."
                + objectMajorId.ToString(CultureInfo.InvariantCulture) + "."
                + objectMinorId.ToString(CultureInfo.InvariantCulture);
        }

        internal static string ObjectIndexString(DatabaseObjectClass objectClass, int schemaId, string objectName)
        {
            // The name goes in as it is, so case sensitivity depends only on the dictionary's
            // comparer. For example, class 1, schema 5 and name "Orders" gives "1.5.Orders".
            return ((int)objectClass).ToString(CultureInfo.InvariantCulture) + "." + schemaId.ToString(CultureInfo.InvariantCulture)
                + "." + objectName;
        }

        /// <summary>
        /// This rebuilds only the five dependency lists from the current container contents. The
        /// lists are cleared first so that a second call does not duplicate entries. Outside
        /// Comparison mode it does nothing.
        /// </summary>
        internal void AddExecutableDependencies(SchemaContainer container)
        {
            if (container.Mode == ContainerMode.Comparison)
            {
                ExecutableDependencies.Clear();
                InboundExecutableDependencies.Clear();
                ExecutableXmlCollectionDependencies.Clear();
                ExecutableColumnDependencies.Clear();
                InboundExecutableColumnDependencies.Clear();

                foreach (var entry in container)
                {
                    // The casts are tried in this order and each match continues the loop, so an
                    // entry that matches an earlier type is never tested against a later one.
                    var dependency = entry as SysExecutableDependency;
                    if (dependency != null)
                    {
                        ExecutableDependencies.Add(dependency);
                        InboundExecutableDependencies.Add(dependency);
                        continue;
                    }

                    var xmlDependency = entry as SysExecutableXmlCollectionDependency;
                    if (xmlDependency != null)
                    {
                        ExecutableXmlCollectionDependencies.Add(xmlDependency);
                        continue;
                    }

                    var columnDependency = entry as SysExecutableColumnDependency;
                    if (columnDependency != null && container.Mode == ContainerMode.Comparison)
                    {
                        ExecutableColumnDependencies.Add(columnDependency);
                        InboundExecutableColumnDependencies.Add(columnDependency);
                    }
                }
            }
        }
    }
}
