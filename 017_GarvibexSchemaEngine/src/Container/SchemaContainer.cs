using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using ContainerMode = Garvibex.SchemaEngine.Enumerations.ContainerMode;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace Garvibex.SchemaEngine.Container
{
  /// <summary>
  /// Abstract snapshot of one database schema that is also the collection of its entries. Every
  /// entry lives in one flat list, and lookups go through ContainerIndexes built by CreateIndexes.
  /// Any member that reads _indexes throws NullReferenceException until CreateIndexes has run.
  /// </summary>
  public abstract class SchemaContainer : ICollection<SysEntry>
  {
    private readonly List<SysExecutableDependency> _executableDependencies = new List<SysExecutableDependency>();

    private readonly List<SysExecutableXmlCollectionDependency> _executableXmlCollectionDependencies =
      new List<SysExecutableXmlCollectionDependency>();

    private readonly List<SysComment> _sysComments = new List<SysComment>();

    private readonly SchemaContainerData _data = new SchemaContainerData();
    private ContainerIndexes _indexes;
    private string _representativeName;
    private List<SysDatabaseEntry> _databases;
    private List<SysLinkedServer> _linkedServers;
    private SysDatabaseProperty _properties;

    /// <summary>
    /// Creates a container for the specified base schema type.  Checks licensing for this feature.
    /// </summary>
    /// <param name="mode">Container mode, i.e., Intelligent or Static.</param>
    /// <param name="serverType">Server type.  Safe to say this is always SqlServer.</param>
    /// <param name="serverVersion">Server version.</param>
    /// <param name="name">Container name.</param>
    /// <param name="collation">Database collation.</param>
    /// <param name="serviceBrokerGuid">Server broker GUID.</param>
    /// <param name="serverName">Server name.</param>
    /// <param name="databaseName">Database name.</param>
    /// <param name="defaultSchemaName">Default schema.</param>
    /// <param name="originalSource">Original source for this container</param>
    /// <param name="isAzure">Indicates server is of type Azure</param>
    internal SchemaContainer(Garvibex.SchemaEngine.Enumerations.ContainerMode mode,
      DatabaseServerType serverType, DatabaseServerVersion serverVersion, string name, string collation,
      string serviceBrokerGuid, string serverName, string databaseName, string defaultSchemaName, string originalSource,
      bool isAzure)
    {
      Mode = mode;
      SetStaticData(serverType, serverVersion, name, collation, serviceBrokerGuid, serverName, databaseName,
        defaultSchemaName, originalSource, isAzure);
      // The licence check runs after the static data is set, so a missing schema-compare licence
      // throws from the constructor and the caller never receives a container.
      ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(schemaCompare: true);
      
      // Create the TypeHandlerFactory here to save the performance cost of initial type discovery and handler order production.
      TypeHandlerFactory.Create(typeof (int));
    }

    /// <summary>
    /// Gets a value indicating whether this container has a specific server version.
    /// </summary>
    public abstract bool HasSpecificVersion { get; }

    /// <summary>
    /// Gets a value indicating whether this container can be synchronized directly.
    /// </summary>
    public abstract bool SupportsDirectSynchronization { get; }

    /// <summary>
    /// Loads the definition of the specified object.
    /// </summary>
    /// <param name="object">The object whose definition is loaded.</param>
    public abstract void LoadObjectDefinition(IDefinableObject @object);

    #region ICollection<SysEntry> Members

    /// <summary>
    /// Determines whether an element is in the System.Collections.Generic.ICollection`1.
    /// </summary>
    /// <returns>
    /// true if item is found in the System.Collections.Generic.ICollection`1; otherwise, false.
    /// </returns>
    /// <param name="item">The object to locate in the System.Collections.Generic.ICollection`1.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public bool Contains(SysEntry item)
    {
      return _data.ObjectEntryList.Contains(item);
    }

    /// <summary>
    /// Removes a specific item from the collection.
    /// </summary>
    /// <returns>
    /// True if item was successfully removed from the System.Collections.Generic.ICollection`1; otherwise, false. This method also returns false if item is not found in the original System.Collections.Generic.ICollection`1.
    /// </returns>
    /// <param name="item">The object to remove from the System.Collections.Generic.ICollection`1.</param>
    /// <exception cref="T:System.NotSupportedException">
    /// This is generally always thrown if the collection is read-only.
    /// </exception>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public bool Remove(SysEntry item)
    {
      // Only the flat list changes. The dependency and comment side lists, Properties and any
      // built indexes still hold the removed item.
      return _data.ObjectEntryList.Remove(item);
    }

    /// <summary>
    /// Add the specified schema element to the collection.
    /// </summary>
    /// <remarks>
    /// Object executable dependencies are added to this collection.
    /// </remarks>
    /// <param name="item">The item to add.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public void Add(SysEntry item)
    {
      _data.ObjectEntryList.Add(item);
      // Every entry goes into the flat list. Dependency entries are also kept in side lists so
      // that AddExecutableDependencyIndexes can index them, and the last SysDatabaseProperty added
      // replaces any earlier one in Properties.
      if (item is SysExecutableDependency)
      {
        _executableDependencies.Add(item as SysExecutableDependency);
      }
      else if (item is SysExecutableXmlCollectionDependency)
      {
        _executableXmlCollectionDependencies.Add(item as SysExecutableXmlCollectionDependency);
      }
      else if (item is SysDatabaseProperty)
      {
        _properties = (SysDatabaseProperty) item;
      }
      // The server version must be set before any Add. That happens in the constructor, so for SQL
      // Server 2000 and lower each SysComment also lands in SysComments.
      if (_data.ServerVersion.IsEqualToOrLowerThan(DatabaseServerVersion.SqlServer2000))
      {
        //For SQL 2000 and lower, comments are tracked separately
        //so that output and analysis can be organised.
        if (item is SysComment)
        {
          _sysComments.Add(item as SysComment);
        }
      }
    }

    /// <summary>
    /// Adds the range.
    /// </summary>
    /// <param name="items">The items.</param>
    public void AddRange(IEnumerable<SysEntry> items)
    {
      foreach (SysEntry entry in items)
      {
        Add(entry);
      }
    }

    /// <summary>
    /// Removes all items from the System.Collections.Generic.ICollection`1.
    /// </summary>
    /// <exception cref="T:System.NotSupportedException">The System.Collections.Generic.ICollection`1 is read-only.
    /// </exception>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public void Clear()
    {
      // Only the flat list is cleared. The side lists, Properties, the cached Databases and
      // LinkedServers lists, and the indexes keep their contents.
      _data.ObjectEntryList.Clear();
    }

    /// <summary>
    /// Copies to.
    /// </summary>
    /// <param name="array">The array.</param>
    /// <param name="arrayIndex">Index of the array.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public void CopyTo(SysEntry[] array, int arrayIndex)
    {
      _data.ObjectEntryList.CopyTo(array, arrayIndex);
    }

    /// <summary>
    /// Gets the total number of objects within the container.
    /// </summary>
    /// <value>The count of objects found in the container.</value>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    [XmlIgnore]
    public int Count
    {
      get { return _data.ObjectEntryList.Count; }
    }

    [XmlIgnore]
    public int ComparableObjectCount
    {
      // This scans the whole list on every call, so the cost grows with the container size.
      get { return _data.ObjectEntryList.Count(se => se.IsComparable); }
    }

    [XmlIgnore]
    internal List<SysExecutableDependency> ExecutableDependencies
    {
      get { return _executableDependencies; }
    }

    [XmlIgnore]
    internal List<SysExecutableXmlCollectionDependency> ExecutableXmlCollectionDependencies
    {
      get { return _executableXmlCollectionDependencies; }
    }

    /// <summary>
    /// Gets a value indicating whether this instance is read only.
    /// </summary>
    /// <value>Always returns false.  The collection is not read only.</value>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    [XmlIgnore]
    public bool IsReadOnly
    {
      get { return false; }
    }

    /// <summary>
    /// Gets the sys comments.
    /// </summary>
    /// <value>The sys comments.</value>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    [XmlIgnore]
    internal List<SysComment> SysComments
    {
      get { return _sysComments; }
    }

    /// <summary>
    /// Gets the <see cref="Garvibex.SchemaEngine.SchemaElements.SysEntry"/> at the specified index.
    /// </summary>
    /// <param name="index">The index of the object within the collection.</param>
    public SysEntry this[int index]
    {
      get
      {
        return _data.ObjectEntryList[index];
      }
    }

    #endregion

    #region IEnumerable Members

    /// <summary>
    /// Returns an enumerator that iterates through a collection.
    /// </summary>
    /// <returns>
    /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
    /// </returns>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    IEnumerator IEnumerable.GetEnumerator()
    {
      return _data.ObjectEntryList.GetEnumerator();
    }

    /// <summary>
    /// Returns an enumerator that iterates through the schema items.
    /// </summary>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public IEnumerator<SysEntry> GetEnumerator()
    {
      return _data.ObjectEntryList.GetEnumerator();
    }

    #endregion

    #region Public methods and properties

    /// <summary>
    /// This must run before any lookup that uses _indexes. It rebuilds the indexes from the current
    /// entries, so later Add calls are not indexed until it is called again.
    /// </summary>
    internal void CreateIndexes(bool isDatabaseDirect)
    {
      _indexes = new ContainerIndexes(this, isDatabaseDirect);
    }

    /// <summary>
    /// Called after resolving any cross-container references.
    /// </summary>
    internal void AddExecutableDependencyIndexes()
    {
      // It needs the indexes from CreateIndexes and only extends them.
      _indexes.AddExecutableDependencies(this);
    }

    /// <summary>
    /// Iterates all container objects, except dependencies, comments and database entries,
    /// to build dependency trees for each.
    /// </summary>
    public void InitialiseAllLevelDependencies()
    {
      // Dependency, comment and database entries have no dependency tree of their own, so they are
      // skipped.
      foreach (SysEntry entry in this.Where(se => !(se is SysExecutableColumnDependency)
                                                  && !(se is SysExecutableDependency)
                                                  && !(se is SysExecutableXmlCollectionDependency)
                                                  && !(se is SysComment)
                                                  && !(se is SysDatabaseEntry)))
      {
        entry.BuildDependencyTreeAtAllLevels();
      }
    }

    /// <summary>
    /// Determines whether the container holds the specified <paramref name="objectSubClass"/>.
    /// </summary>
    /// <param name="objectSubClass">The object sub class.</param>
    /// <returns>
    ///   <c>true</c> if the container contains the specified <paramref name="objectSubClass"/>; otherwise, <c>false</c>.
    /// </returns>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public bool Contains(DatabaseObjectSubClass objectSubClass)
    {
      // The sub class value is used directly as an array position. A value outside the counts
      // array throws IndexOutOfRangeException.
      return _indexes.ObjectTypeCounts[(int) objectSubClass] > 0;
    }

    /// <summary>
    /// Determines whether the container contains any objects of the specified list of <paramref name="objectSubClasses"/>.
    /// </summary>
    /// <param name="objectSubClasses">Object sub classes.</param>
    /// <returns>
    ///   <c>true</c> if the container contains objects of any of the specified <paramref name="objectSubClasses"/>; otherwise, <c>false</c>.
    /// </returns>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public bool ContainsAnyOf(IEnumerable<DatabaseObjectSubClass> objectSubClasses)
    {
      // An empty sequence gives false.
      return objectSubClasses.Any(dosc => _indexes.ObjectTypeCounts[(int) dosc] > 0);
    }

    /// <summary>
    /// Determines whether the container contains objects of all of the specified list of <paramref name="objectSubClasses"/>.
    /// </summary>
    /// <param name="objectSubClasses">Object sub classes.</param>
    /// <returns>
    ///   <c>true</c> if the container contains objects of all of the specified <paramref name="objectSubClasses"/>; otherwise, <c>false</c>.
    /// </returns>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public bool ContainsAllOf(IEnumerable<DatabaseObjectSubClass> objectSubClasses)
    {
      // An empty sequence gives true, because All holds vacuously.
      return objectSubClasses.All(dosc => _indexes.ObjectTypeCounts[(int) dosc] != 0);
    }

    /// <summary>
    /// Gets a count of objects per <see cref="DatabaseObjectSubClass"/> present in the container.
    /// </summary>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public int CountOf(DatabaseObjectSubClass objectSubClass)
    {
      return _indexes.ObjectTypeCounts[(int) objectSubClass];
    }

    /// <summary>
    /// Returns all of the <see cref="SysEntry"/> objects of a specific <see cref="DatabaseObjectClass"/>.
    /// </summary>
    /// <param name="objectClass">The object class.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public IEnumerable<SysEntry> FindAllEntriesByClass(DatabaseObjectClass objectClass)
    {
      return _data.ObjectEntryList.Where(se => se.ObjectClass == objectClass);
    }

    /// <summary>
    /// Find all entries by sub class.
    /// </summary>
    /// <param name="subClass">The sub class.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public IEnumerable<SysEntry> FindAllEntriesBySubClass(DatabaseObjectSubClass subClass)
    {
      // The bucket is keyed by the sub class value, so there is no extra type filter here.
      return _indexes.TypedObjects.AllEntriesForStorageHashCode((int) subClass);
    }

    /// <summary>
    /// Finds all entries by sub class.
    /// </summary>
    /// <param name="subClasses">The sub classes.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    internal IEnumerable<SysEntry> FindAllEntriesBySubClass(IEnumerable<DatabaseObjectSubClass> subClasses)
    {
      List<SysEntry> result = new List<SysEntry>();
      foreach (DatabaseObjectSubClass objectSubClass in subClasses)
      {
        result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) objectSubClass));
      }
      return result;
    }

    /// <summary>
    /// Finds all entries of a sub class that reference the specified entry.
    /// </summary>
    /// <param name="referencedEntry">The referenced entry.</param>
    /// <param name="objectSubClass">The sub class.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    internal IEnumerable<SysEntry> FindAllReferencingEntriesBySubClass(SysEntry referencedEntry,
      DatabaseObjectSubClass objectSubClass)
    {
      // The lazy Where runs References again each time the result is enumerated.
      return _indexes.TypedObjects.AllEntriesForStorageHashCode((int) objectSubClass).Where(
        se => se.References(referencedEntry));
    }

    /// <summary>
    /// Finds all entries of the sub classes that reference the specified entry.
    /// </summary>
    /// <param name="referencedEntry">The referenced entry.</param>
    /// <param name="objectSubClasses">The sub classes.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    internal IEnumerable<SysEntry> FindAllReferencingEntriesBySubClass(SysEntry referencedEntry,
      IEnumerable<DatabaseObjectSubClass> objectSubClasses)
    {
      // The result is lazy, and it reads the indexes at the time it is enumerated.
      return objectSubClasses.SelectMany(
        dosc =>
          _indexes.TypedObjects.AllEntriesForStorageHashCode((int) dosc).Where(se => se.References(referencedEntry)));
    }

    internal SysAssemblyFile GetAssemblyFile(int assemblyId, string fileName, ComparisonOptions options)
    {
      // Case sensitivity follows the comparison options, so "A.dll" and "a.dll" match unless
      // UseCaseSensitiveMatching is set.
      StringComparison comparison = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;

      return
        _indexes.AssemblyFiles.AllEntriesForStorageHashCode(assemblyId)
          .FirstOrDefault(saf => string.Equals(saf.Name, fileName, comparison));
    }

    internal IEnumerable<SysEntry> GetAssemblyOwnedEntries(int assemblyId)
    {
      return _indexes.AssemblyObjects.AllEntriesForStorageHashCode(assemblyId).OfType<SysEntry>();
    }

    [Localizable(false)]
    internal IEnumerable<SysBinding> GetBindingsForObject(SysEntry entry)
    {
      if (entry is SysTable || entry is SysType)
      {
        // Table and type bindings are keyed by the major id alone, and a copy is returned so
        // callers can change it.
        return new List<SysBinding>(_indexes.ObjectBindings.AllEntriesForStorageHashCode(entry.ObjectMajorId));
      }
      if (entry is SysColumn)
      {
        // Get all of the bindings for the respective table and keep only those for this column,
        // because there's no other way to establish this relationship.
        List<SysBinding> result = new List<SysBinding>(_indexes.ObjectBindings.AllEntriesForStorageHashCode(entry.ObjectMajorId));
        // The loop runs backwards so RemoveAt does not shift elements that have not been checked
        // yet.
        for (int i = result.Count - 1; i >= 0; i--)
        {
          if (result[i].ObjectMinorId != entry.ObjectMinorId)
            result.RemoveAt(i);
        }
        return result;
      }
      // Any other entry type is a caller error rather than an empty result.
      throw new InvalidOperationException("Can only retrieve bindings for SysTable, SysType or SysColumn objects.");
    }

    public IEnumerable<SysEntry> GetChildObjects(int objectMajorId, bool includeInboundForeignKeys, bool includeIndexes)
    {
      if (!includeInboundForeignKeys && !includeIndexes)
      {
        // This fast path returns a copy of the parented objects only.
        return new List<SysEntry>(_indexes.ParentedObjects.AllEntriesForStorageHashCode(objectMajorId));
      }

      List<SysEntry> result = new List<SysEntry>();
      result.AddRange(_indexes.ParentedObjects.AllEntriesForStorageHashCode(objectMajorId));
      if (includeInboundForeignKeys)
      {
        // Foreign keys that point at this object are appended after its own children, and indexes
        // come last.
        _indexes.InboundForeignKeys.AllEntriesForStorageHashCode(objectMajorId).Each(result.Add);
      }
      if (includeIndexes)
      {
        _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectMajorId).Each(result.Add);
      }
      return result;
    }

    /// <summary>
    /// Gets the classed object.
    /// </summary>
    /// <param name="objectClass">The object class.</param>
    /// <param name="objectMajorId">The object ID.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public SysEntry GetClassedObject(DatabaseObjectClass objectClass, int objectMajorId)
    {
      SysEntry result;
      // The key is built by ObjectIndexString from the class and major id, so it must match the
      // way ContainerIndexes builds its keys.
      return _indexes.ObjectClassesAndMajorIDs.TryGetValue(ContainerIndexes.ObjectIndexString(objectClass, objectMajorId),
        out result)
        ? result
        : null;
    }

    /// <summary>
    /// Gets the classed object.
    /// </summary>
    /// <param name="objectClass">The object class.</param>
    /// <param name="objectMajorId">The object identifier.</param>
    /// <param name="objectMinorId">The minor object identifier.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public SysEntry GetClassedObject(DatabaseObjectClass objectClass, int objectMajorId, int objectMinorId)
    {
      return GetMinorIdObject(objectClass, objectMajorId, objectMinorId);
    }

    public string GetClassedObjectName(DatabaseObjectClass objectClass, int objectId)
    {
      string key = ContainerIndexes.ObjectIndexString(objectClass, objectId);
      SysEntry entry;
      if (!_indexes.ObjectClassesAndMajorIDs.TryGetValue(key, out entry))
      {
        // A missing object yields an empty string, not null.
        return string.Empty;
      }
      return entry.ObjectName;
    }

    public string GetColumnName(int objectId, int columnId)
    {
      // Only the first column with this id is used, and an empty string means there is no such
      // column.
      foreach (SysColumn col in _indexes.ObjectColumns.AllEntriesForStorageHashCode(objectId).Where(
        sc => sc.ColumnID == columnId))
      {
        return col.Name;
      }
      return string.Empty;
    }

    public SysColumn GetColumn(int objectId, int columnId)
    {
      return
        _indexes.ObjectColumns.AllEntriesForStorageHashCode(objectId).FirstOrDefault(sc => sc.ColumnID == columnId);
    }

    public SysColumn GetColumn(int objectId, string columnName, ComparisonOptions options)
    {
      IEnumerable<SysColumn> columns = _indexes.ObjectColumns.AllEntriesForStorageHashCode(objectId);
      StringComparison comparisonType = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;
      // This throws NullReferenceException if an indexed column has a null Name.
      return columns.FirstOrDefault(sc => sc.Name.Equals(columnName, comparisonType));
    }

    internal IEnumerable<SysColumn> GetColumnsForObject(SysEntry entry)
    {
      List<SysColumn> result = new List<SysColumn>(_indexes.ObjectColumns.AllEntriesForStorageHashCode(entry.ObjectMajorId));
      // Sorting uses the entries' own ordering, so columns come back in their defined order rather
      // than index order.
      result.Sort();
      return result;
    }

    internal IEnumerable<SysRoleMember> GetMembershipsForPrincipal(int principalId)
    {
      return new List<SysRoleMember>(_indexes.RoleMembers.AllEntriesForStorageHashCode(principalId));
    }

    internal IEnumerable<SysColumn> GetColumnsForObject(int objectId)
    {
      List<SysColumn> result = new List<SysColumn>(_indexes.ObjectColumns.AllEntriesForStorageHashCode(objectId));
      result.Sort();
      return result;
    }

    public SysEntry GetEntryByClassSchemaAndName(DatabaseObjectClass objectClass, string schemaName, string objectName,
      ComparisonOptions options)
    {
      SysEntry result;
      // Two name indexes exist so that case-sensitive and case-insensitive matching each use a
      // direct key lookup.
      var lookup = options.UseCaseSensitiveMatching ? _indexes.ObjectClassesAndNamesCaseSensitive : _indexes.ObjectClassesAndNames;
      // Schemas are keyed with major id 0. The schema name is resolved to its SchemaID first, and
      // then the object is looked up under that id.
      if (lookup.TryGetValue(
        ContainerIndexes.ObjectIndexString(DatabaseObjectClass.Schema, 0, schemaName), out result))
      {
        SysSchema schema = result as SysSchema;
        return schema != null
          ? GetEntryByClassSchemaAndName(objectClass, schema.SchemaID, objectName, options)
          : null;
      }
      return null;
    }

    public SysEntry GetEntryByClassSchemaAndName(DatabaseObjectClass objectClass, int schemaId, string objectName,
      ComparisonOptions options)
    {
      SysEntry result;
      var lookup = options.UseCaseSensitiveMatching ? _indexes.ObjectClassesAndNamesCaseSensitive : _indexes.ObjectClassesAndNames;
      return !lookup.TryGetValue(
        ContainerIndexes.ObjectIndexString(objectClass, schemaId, objectName), out result)
        ? null
        : result;
    }

    public IEnumerable<SysEntry> GetEntryListByName(string objectName, ComparisonOptions options)
    {
      // The bucket hash is always case-insensitive, so "Orders" and "ORDERS" share a bucket in
      // both modes. The exact comparison below then applies case sensitivity, and a null name
      // throws ArgumentNullException here.
      int objectNameHashCode = StringComparer.OrdinalIgnoreCase.GetHashCode(objectName);
      StringComparison comparison = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;
      // ToList takes a snapshot, so later changes to the index are not seen.
      return _indexes.ObjectNames.AllEntriesForStorageHashCode(objectNameHashCode).Where(se => string.Equals(objectName, se.ObjectName, comparison)).ToList();
    }

    public IEnumerable<SysEntry> GetEntryListByName(string objectName, ComparisonOptions options, Interfaces.IContainerResolver resolver, bool useSynonymResolution)
    {
      int objectNameHashCode = StringComparer.OrdinalIgnoreCase.GetHashCode(objectName);
      StringComparison comparison = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;
      // Unlike the overload above, this result is lazy, so resolution runs again on every
      // enumeration.
      return _indexes.ObjectNames.AllEntriesForStorageHashCode(objectNameHashCode).Where(x => string.Equals(objectName, x.ObjectName, comparison)).Select(se => se.GetResolvedSysEntry(resolver, useSynonymResolution));
    }

    public IEnumerable<SysEntry> GetEntryListByClassAndName(DatabaseObjectClass objectClass, string objectName,
      ComparisonOptions options)
    {
      int objectNameHashCode = StringComparer.OrdinalIgnoreCase.GetHashCode(objectName);
      StringComparison comparison = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;
      // The result is lazy and is filtered by class before the name comparison.
      return _indexes.ObjectNames.AllEntriesForStorageHashCode(objectNameHashCode).Where(se => se.ObjectClass == objectClass).Where(
        se => string.Equals(objectName, se.ObjectName, comparison));
    }

    internal IEnumerable<SysEntry> GetExecutableColumnDependencies(int objectId, int columnId)
    {
      // A storage hash code can be shared by different object and column pairs, so the ids are
      // compared again. Referencing ids without a definable object are dropped.
      return
        _indexes.InboundExecutableColumnDependencies.AllEntriesForStorageHashCode(
          SysExecutableColumnDependency.GetStorageHashCode(objectId, columnId))
          .Where(secd => secd.ReferencedID == objectId && secd.ReferencedColumnID == columnId)
          .Select(secd => GetClassedObject(DatabaseObjectClass.ObjectOrColumn, secd.ReferencingID))
          .Where(se => se is IDefinableObject);
    }

    internal IEnumerable<SysAssemblyFile> GetFilesForAssembly(int assemblyId)
    {
      // The AssemblyID is checked again because a bucket may hold entries from other assemblies.
      return
        _indexes.AssemblyFiles.AllEntriesForStorageHashCode(assemblyId).Where(
          saf => saf.AssemblyID == assemblyId);
    }

    internal IEnumerable<SysForeignKeyConstraint> GetInboundForeignKeys(int objectMajorId)
    {
      return _indexes.InboundForeignKeys.AllEntriesForStorageHashCode(objectMajorId);
    }

    internal SysIndexObject GetIndex(int objectId, int indexId)
    {
      return
        _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectId).FirstOrDefault(
          si => si.IndexId == indexId);
    }

    internal SysIndexObject GetIndex(int objectId, string indexName, ComparisonOptions options)
    {
      IEnumerable<SysIndexObject> indexes = _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectId);
      StringComparison comparison = options.UseCaseSensitiveMatching
        ? StringComparison.Ordinal
        : StringComparison.OrdinalIgnoreCase;
      return indexes.FirstOrDefault(si => string.Equals(si.Name, indexName, comparison));
    }

    internal IEnumerable<SysIndexObject> GetIndexesForObject(int objectMajorId)
    {
      return _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectMajorId);
    }

    internal SysFullTextIndex GetFullTextIndexForObject(int objectMajorId)
    {
      SysFullTextIndex result;
      // There is at most one full-text index per object, and null means the object has none.
      return !_indexes.ObjectFullTextIndexes.TryGetValue(objectMajorId, out result) ? null : result;
    }

    internal string GetIndexName(int objectId, int indexId)
    {
      foreach (SysIndexObject index in _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectId).Where(
        si => si.IndexId == indexId))
      {
        return index.Name;
      }
      return string.Empty;
    }

    internal SysEntry GetIndexOrEnforcedObject(int objectId, int indexId)
    {
      // The index with this id is either an index or a unique/pkey constraint.  Check if it's a unique/pkey.  That returns a better object.
      foreach (SysIndexObject index in _indexes.ObjectIndexes.AllEntriesForStorageHashCode(objectId).Where(
        si => si.IndexId == indexId))
      {
        if (index.IsUniqueConstraintIndex || index.IsPrimaryKeyIndex)
        {
          foreach (SysConstraint constraint in _indexes.ObjectConstraints.AllEntriesForStorageHashCode(objectId))
          {
            // A constraint whose UniqueIndexID does not match is skipped, and the search carries
            // on with the next constraint.
            if (constraint is SysUniqueConstraint)
            {
              SysUniqueConstraint suc = constraint as SysUniqueConstraint;
              if (suc.UniqueIndexID != indexId)
                continue;
              return suc;
            }
            if (constraint is SysPrimaryKeyConstraint)
            {
              SysPrimaryKeyConstraint spkc = constraint as SysPrimaryKeyConstraint;
              if (spkc.UniqueIndexID == indexId)
                return spkc;
            }
          }
        }
        return index;
      }
      return null;
    }

    internal SysEntry GetMinorIdObject(DatabaseObjectClass @class, int majorId, int minorId)
    {
      string key = ContainerIndexes.ObjectIndexString(@class, majorId, minorId);
      SysEntry result;
      if (!_indexes.ObjectClassesMajorAndMinorIDs.TryGetValue(key, out result))
      {
        // Null means there is no entry for this class, major id and minor id.
        return null;
      }
      return result;
    }

    internal string GetMinorIdObjectName(DatabaseObjectClass @class, int majorId, int minorId)
    {
      string key = ContainerIndexes.ObjectIndexString(@class, majorId, minorId);
      SysEntry entry;
      if (_indexes.ObjectClassesMajorAndMinorIDs.TryGetValue(key, out entry))
      {
        return entry.ObjectName;
      }
      return string.Empty;
    }

    internal IEnumerable<SysParameter> GetParametersForObject(SysEntry entry)
    {
      List<SysParameter> result = new List<SysParameter>(_indexes.ObjectParameters.AllEntriesForStorageHashCode(entry.ObjectMajorId));
      // The copy is sorted, so parameters come back in their defined order.
      result.Sort();
      return result;
    }

    internal IEnumerable<SysSystemProcedureParameter> GetSystemStoredProcedureParameters(
      SysSystemStoredProcedure entry)
    {
      // This returns the live bucket without a copy, unlike the user system procedure variant
      // below.
      return _indexes.SystemStoredProcedureParameters.AllEntriesForStorageHashCode(entry.ObjectId);
    }

    internal IEnumerable<SysUserSystemProcedureParameter> GetUserSystemStoredProcedureParameters(
      SysUserSystemStoredProcedure entry)
    {
      return new List<SysUserSystemProcedureParameter>(_indexes.UserSystemStoredProcedureParameters.AllEntriesForStorageHashCode(entry.ObjectId));
    }

    internal IEnumerable<SysPermission> GetPrincpalPermissions(SysDatabasePrincipal principal)
    {
      return new List<SysPermission>(_indexes.UserPermissions.AllEntriesForStorageHashCode(principal.PrincipalId));
    }

    internal IEnumerable<SysEntry> GetPrincpalOwnedObjects(SysDatabasePrincipal principal)
    {
      return new List<SysEntry>(_indexes.PrincipalOwnedObjects.AllEntriesForStorageHashCode(principal.PrincipalId));
    }


    internal IEnumerable<SysAttachableProperty> GetPropertiesForObject(SysEntry entry)
    {
      // A bucket keyed by major id can hold properties of other minor objects, so References
      // narrows it to this entry.
      return _indexes.ObjectProperties.AllEntriesForStorageHashCode(entry.ObjectMajorId).Where(
        sap => sap.References(entry));
    }

    internal string GetQualifiedObjectName(int objectId, bool useParentheses)
    {
      string key = ContainerIndexes.ObjectIndexString(DatabaseObjectClass.ObjectOrColumn, objectId);
      SysEntry result;
      if (!_indexes.ObjectClassesAndMajorIDs.TryGetValue(key, out result))
      {
        return string.Empty;
      }
      // Ids that resolve to something other than a SysObject give an empty string, as a missing id
      // does.
      if (result is SysObject)
      {
        SysObject obj = result as SysObject;
        // For example, schema dbo and object T give dbo.T, or the delimited form of each part when
        // useParentheses is set.
        return useParentheses
          ? obj.ObjectSchemaName.DelimitSqlIdentifier() + "." + obj.ObjectName.DelimitSqlIdentifier()
          : obj.ObjectSchemaName + "." + obj.ObjectName;
      }
      return string.Empty;
    }

    internal string GetQualifiedObjectName(int objectId)
    {
      return GetQualifiedObjectName(objectId, true);
    }

    internal IEnumerable<SysEntry> GetReferencedExecutableObjects(SysEntry referencingObject)
    {
      // Entries are keyed by Key, so a table reached both directly and through a column dependency
      // appears only once. The result keeps first-seen order.
      Dictionary<string, SysEntry> objLookup = new Dictionary<string, SysEntry>();
      List<SysExecutableDependency> referencedObjects =
        new List<SysExecutableDependency>(_indexes.ExecutableDependencies.AllEntriesForStorageHashCode(referencingObject.ObjectMajorId));
      List<SysEntry> result = new List<SysEntry>();
      foreach (SysExecutableDependency sd in referencedObjects)
      {
        //An object referencing itself is ignored, so that an object which refers to itself
        //(e.g. a function that selects from itself) does not produce a recursive dependency.
        if (sd.ReferencedID != sd.ReferencingID)
        {
          SysEntry entry = GetClassedObject(DatabaseObjectClass.ObjectOrColumn, sd.ReferencedID);
          // Missing or non-comparable referenced objects are left out, together with their columns
          // and indexes.
          if (entry != null && entry.IsComparable)
          {
            string key = entry.Key;
            if (!objLookup.ContainsKey(key))
            {
              objLookup.Add(key, entry);
              result.Add(entry);
              if (entry is SysTable)
              {
                // Table references need to include all column-level dependency objects on said table.
                foreach (SysColumn col in ((SysTable) entry).Columns)
                {
                  key = col.Key;
                  if (!objLookup.ContainsKey(key))
                  {
                    objLookup.Add(key, col);
                    result.Add(col);
                  }
                }
              }
              else if (entry is SysView)
              {
                // View references need to include the indexes on said view.
                foreach (SysIndex viewIndex in ((SysView) entry).Indexes.OfType<SysIndex>())
                {
                  key = viewIndex.Key;
                  if (!objLookup.ContainsKey(key))
                  {
                    objLookup.Add(key, viewIndex);
                    result.Add(viewIndex);
                  }
                }
              }
            }
          }
        }
      }

      foreach (
        SysExecutableColumnDependency colReference in
          new List<SysExecutableColumnDependency>(_indexes.ExecutableColumnDependencies.AllEntriesForStorageHashCode(
            referencingObject.ObjectMajorId)))
      {
        // Column references back into the referencing object itself are skipped, as self
        // references are above.
        if (referencingObject.ObjectMajorId != colReference.ReferencedID)
        {
          SysEntry entry = GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, colReference.ReferencedID,
            colReference.ReferencedColumnID);
          if (entry != null)
          {
            string key = entry.Key;
            // Unlike the object pass, a column that is not comparable is not recorded in the
            // lookup, so a later duplicate is checked again.
            if (!objLookup.ContainsKey(key) && entry.IsComparable)
            {
              result.Add(entry);
              objLookup.Add(key, entry);
            }
          }
        }
      }
      return result;
    }

    internal IEnumerable<SysEntry> GetReferencedXmlSchemaCollections(SysEntry referencingObject)
    {
      return
        _indexes.ExecutableXmlCollectionDependencies.AllEntriesForStorageHashCode(referencingObject.ObjectMajorId).Select(
            sed => GetClassedObject(DatabaseObjectClass.XmlSchemaCollection, sed.ReferencedID)).Where(
            referencedObject => referencedObject != null && referencedObject.IsComparable);
    }

    internal IEnumerable<SysEntry> GetReferencingExecutableObjects(SysEntry referencedObject)
    {
      return
        _indexes.InboundExecutableDependencies.AllEntriesForStorageHashCode(referencedObject.ObjectMajorId).Select(
            sed => GetClassedObject(DatabaseObjectClass.ObjectOrColumn, sed.ReferencingID)).Where(
            referencingObject =>
            referencingObject != null && referencingObject.References(referencedObject) &&
            referencingObject.IsComparable);
    }

    /// <summary>
    /// Gets the triggers for object.
    /// </summary>
    /// <param name="objectMajorId">The object id.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    internal IEnumerable<SysEntry> GetTriggersForObject(int objectMajorId)
    {
      // Only DML triggers, both T-SQL and assembly ones, are taken from the object's parented
      // children.
      return _indexes.ParentedObjects.AllEntriesForStorageHashCode(objectMajorId).Where(
        se => se is SysDmlTrigger || se is SysAssemblyDmlTrigger);
    }

    internal IEnumerable<SysColumn> GetColumnsForTypeId(int typeId)
    {
      return _indexes.TypeColumns.AllEntriesForStorageHashCode(typeId);
    }


    public ContainerMode Mode { get; set; }

    /// <summary>
    /// Creates a unique key for the container.
    /// </summary>
    public string Key
    {
      // The key is lower-cased with invariant rules, so server "Srv" and database "Db" give
      // "srv.db". A null part becomes an empty string in the concatenation.
      get { return (_data.ServerName + "." + _data.DatabaseName).ToLowerInvariant(); }
    }

    public string RepresentativeName
    {
      get
      {
        // The name is cached once it is computed. An empty result is recomputed on every call, and
        // invalid connection-string text throws from SqlConnectionStringBuilder.
        if (string.IsNullOrEmpty(_representativeName))
          _representativeName =
            new SqlConnectionStringBuilder(_data.OriginalSourcePlainText).RepresentativeName();
        return _representativeName;
      }
    }

    private IEnumerable<T> GetObjects<T>(DatabaseObjectSubClass subClass)
    {
      // Checking the count first avoids touching a bucket that does not exist. Each call returns a
      // new sorted list.
      if (Contains(subClass))
      {
        List<T> result = new List<T>(_indexes.TypedObjects.AllEntriesForStorageHashCode((int)subClass).OfType<T>());
        result.Sort();
        return result;
      }
      return Enumerable.Empty<T>();
    }

    public IEnumerable<SysAggregateFunction> AggregateFunctions
    {
      get { return GetObjects<SysAggregateFunction>(DatabaseObjectSubClass.AggregateFunction); }
    }

    public IEnumerable<SysApplicationRole> ApplicationRoles
    {
      get { return GetObjects<SysApplicationRole>(DatabaseObjectSubClass.ApplicationRole); }
    }

    public IEnumerable<SysAssembly> Assemblies
    {
      get { return GetObjects<SysAssembly>(DatabaseObjectSubClass.Assembly); }
    }

    public IEnumerable<SysAssemblyDdlTrigger> AssemblyDdlTriggers
    {
      get { return GetObjects<SysAssemblyDdlTrigger>(DatabaseObjectSubClass.AssemblyDdlTrigger); }
    }

    public IEnumerable<SysAssemblyDmlTrigger> AssemblyDmlTriggers
    {
      get { return GetObjects<SysAssemblyDmlTrigger>(DatabaseObjectSubClass.AssemblyDmlTrigger); }
    }

    public IEnumerable<SysAssemblyScalarFunction> AssemblyScalarFunctions
    {
      get { return GetObjects<SysAssemblyScalarFunction>(DatabaseObjectSubClass.AssemblyScalarFunction); }
    }

    public IEnumerable<SysAssemblyStoredProcedure> AssemblyStoredProcedures
    {
      get { return GetObjects<SysAssemblyStoredProcedure>(DatabaseObjectSubClass.AssemblyStoredProcedure); }
    }

    public IEnumerable<SysAssemblyTableFunction> AssemblyTableFunctions
    {
      get { return GetObjects<SysAssemblyTableFunction>(DatabaseObjectSubClass.AssemblyTableFunction); }
    }

    public IEnumerable<SysAssemblyType> AssemblyUserDefinedTypes
    {
      get
      {
        List<SysAssemblyType> result = new List<SysAssemblyType>();
        // Only user-defined assembly types are included, and system assembly types are filtered
        // out.
        if (Contains(DatabaseObjectSubClass.AssemblyType))
        {
          result.AddRange(
            _indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.AssemblyType).OfType
              <SysAssemblyType>()
              .Where(sat => sat.IsUserDefined));
        }
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysAsymmetricKey> AsymmetricKeys
    {
      get { return GetObjects<SysAsymmetricKey>(DatabaseObjectSubClass.AsymmetricKey); }
    }

    public IEnumerable<SysCertificate> Certificates
    {
      get { return GetObjects<SysCertificate>(DatabaseObjectSubClass.Certificate); }
    }

    public IEnumerable<SysCollation> Collations
    {
      get { return GetObjects<SysCollation>(DatabaseObjectSubClass.Collation); }
    }

    public IEnumerable<SysEntry> DatabasePrincipals
    {
      get
      {
        List<SysEntry> result = new List<SysEntry>();
        if (Contains(DatabaseObjectSubClass.DatabaseRole))
        {
          // Roles, users and application roles are merged and then sorted together as SysEntry.
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.DatabaseRole));
        }
        if (Contains(DatabaseObjectSubClass.DatabaseUser))
        {
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.DatabaseUser));
        }
        if (Contains(DatabaseObjectSubClass.ApplicationRole))
        {
          result.AddRange(
            _indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.ApplicationRole));
        }
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysDatabaseRole> DatabaseRoles
    {
      get { return GetObjects<SysDatabaseRole>(DatabaseObjectSubClass.DatabaseRole); }
    }

    public IEnumerable<SysDatabaseEntry> Databases
    {
      get
      {
        // The list is built on first use and then kept. Entries added or removed later are not
        // reflected.
        return _databases ?? (_databases = new List<SysDatabaseEntry>(GetObjects<SysDatabaseEntry>(DatabaseObjectSubClass.DatabaseEntry)));
      }
    }

    public IEnumerable<SysEntry> DatabaseScopedObjects
    {
      get
      {
        // This is a full scan of the flat list rather than an index lookup.
        List<SysEntry> result =
          this.Where(se => !se.IsSchemaScoped && !(se is IAttachableScopeEntry) && !(se is IServerScopeEntry))
            .ToList();
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysDatabaseUser> DatabaseUsers
    {
      get { return GetObjects<SysDatabaseUser>(DatabaseObjectSubClass.DatabaseUser); }
    }

    public IEnumerable<SysEntry> DataSpaces
    {
      get
      {
        List<SysEntry> result = new List<SysEntry>();
        if (Contains(DatabaseObjectSubClass.FileGroup))
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.FileGroup));
        if (Contains(DatabaseObjectSubClass.PartitionScheme))
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.PartitionScheme));
        result.Sort();
        return result;
      }
    }

    public IEnumerable<IDataStorageObject> DataStorageObjects
    {
      get {
        // Tables come before views, and the result is not sorted.
        return
          FindAllEntriesBySubClass(new[] {DatabaseObjectSubClass.Table, DatabaseObjectSubClass.View}).OfType<IDataStorageObject>(); }
    }

    public IEnumerable<SysDdlTrigger> DdlTriggers
    {
      get { return GetObjects<SysDdlTrigger>(DatabaseObjectSubClass.DdlTrigger); }
    }

    public IEnumerable<SysDmlTrigger> DmlTriggers
    {
      get { return GetObjects<SysDmlTrigger>(DatabaseObjectSubClass.DmlTrigger); }
    }

    public IEnumerable<SysExtendedProperty> ExtendedProperties
    {
      get
      {
        List<SysExtendedProperty> result = new List<SysExtendedProperty>();
        if (Contains(DatabaseObjectSubClass.ExtendedProperty))
        {
          // Only database-level extended properties are included, and the result is not sorted.
          result.AddRange(
            _indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.ExtendedProperty).OfType
              <SysExtendedProperty>()
              .Where(sep => sep.Class == DatabaseObjectClass.Database));
        }
        return result;
      }
    }

    public IEnumerable<SysFileGroup> FileGroups
    {
      get { return GetObjects<SysFileGroup>(DatabaseObjectSubClass.FileGroup); }
    }

    public IEnumerable<SysFullTextCatalog> FullTextCatalogs
    {
      get { return GetObjects<SysFullTextCatalog>(DatabaseObjectSubClass.FullTextCatalog); }
    }

    public IEnumerable<SysFullTextStopList> FullTextStopLists
    {
      get { return GetObjects<SysFullTextStopList>(DatabaseObjectSubClass.FullTextStopList); }
    }

    public IEnumerable<SysFullTextPropertyList> FullTextPropertyLists
    {
      get { return GetObjects<SysFullTextPropertyList>(DatabaseObjectSubClass.FullTextPropertyList); }
    }

    public IEnumerable<SysSequence> Sequences
    {
      get { return GetObjects<SysSequence>(DatabaseObjectSubClass.Sequence); }
    }

    public IEnumerable<SysInlineTableFunction> InlineTableFunctions
    {
      get { return GetObjects<SysInlineTableFunction>(DatabaseObjectSubClass.InlineTableFunction); }
    }

    public IEnumerable<SysLinkedServer> LinkedServers
    {
      // As with Databases, the list is cached on first access.
      get { return _linkedServers ?? (_linkedServers = new List<SysLinkedServer>(GetObjects<SysLinkedServer>(DatabaseObjectSubClass.LinkedServer))); }
    }

    public IEnumerable<SysPartitionFunction> PartitionFunctions
    {
      get { return GetObjects<SysPartitionFunction>(DatabaseObjectSubClass.PartitionFunction); }
    }

    public IEnumerable<SysPartitionScheme> PartitionSchemes
    {
      get { return GetObjects<SysPartitionScheme>(DatabaseObjectSubClass.PartitionScheme); }
    }

    public IEnumerable<SysPlanGuide> PlanGuides
    {
      get
      {
        return GetObjects<SysPlanGuide>(DatabaseObjectSubClass.PlanGuide);
      }
    }

    public IEnumerable<SysRemoteServiceBinding> RemoteServiceBindings
    {
      get { return GetObjects<SysRemoteServiceBinding>(DatabaseObjectSubClass.RemoteServiceBinding); }
    }

    public IEnumerable<SysReplicationFilterProcedure> ReplicationFilterProcedures
    {
      get
      {
        return
          GetObjects<SysReplicationFilterProcedure>(DatabaseObjectSubClass.ReplicationFilterProcedure);
      }
    }

    public IEnumerable<SysRoute> Routes
    {
      get { return GetObjects<SysRoute>(DatabaseObjectSubClass.Route); }
    }

    public IEnumerable<SysScalarFunction> ScalarFunctions
    {
      get { return GetObjects<SysScalarFunction>(DatabaseObjectSubClass.ScalarFunction); }
    }

    public IEnumerable<SysSchema> Schemas
    {
      get { return GetObjects<SysSchema>(DatabaseObjectSubClass.Schema); }
    }

    public IEnumerable<SysEntry> SchemaScopedObjects
    {
      get
      {
        List<SysEntry> result = new List<SysEntry>();
        if (Contains(DatabaseObjectSubClass.Schema))
        {
          foreach (
            SysSchema schema in
              _indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.Schema).OfType<SysSchema>()
            )
          {
            // Schema-scoped objects are taken from each schema's Members, so an object that no
            // schema lists is not included.
            result.AddRange(schema.Members);
          }
        }
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysServerPrincipal> ServerPrincipals
    {
      get { return GetObjects<SysServerPrincipal>(DatabaseObjectSubClass.ServerPrincipal); }
    }

    public IEnumerable<SysBrokerPriority> ServiceBrokerPriorities
    {
      get { return GetObjects<SysBrokerPriority>(DatabaseObjectSubClass.BrokerPriority); }
    }

    public IEnumerable<SysServiceContract> ServiceContracts
    {
      get { return GetObjects<SysServiceContract>(DatabaseObjectSubClass.ServiceContract); }
    }

    public IEnumerable<SysServiceMessageType> ServiceMessageTypes
    {
      get { return GetObjects<SysServiceMessageType>(DatabaseObjectSubClass.ServiceMessageType); }
    }

    public IEnumerable<SysServiceQueue> ServiceQueues
    {
      get { return GetObjects<SysServiceQueue>(DatabaseObjectSubClass.ServiceQueue); }
    }

    public IEnumerable<SysService> Services
    {
      get { return GetObjects<SysService>(DatabaseObjectSubClass.Service); }
    }

    public IEnumerable<SysDefault> StandaloneDefaults
    {
      get { return GetObjects<SysDefault>(DatabaseObjectSubClass.Default); }
    }

    public IEnumerable<SysRule> StandaloneRules
    {
      get { return GetObjects<SysRule>(DatabaseObjectSubClass.Rule); }
    }

    public IEnumerable<SysStoredProcedure> StoredProcedures
    {
      get { return GetObjects<SysStoredProcedure>(DatabaseObjectSubClass.StoredProcedure); }
    }

    public IEnumerable<SysSymmetricKey> SymmetricKeys
    {
      get { return GetObjects<SysSymmetricKey>(DatabaseObjectSubClass.SymmetricKey); }
    }

    public IEnumerable<SysSynonym> Synonyms
    {
      get { return GetObjects<SysSynonym>(DatabaseObjectSubClass.Synonym); }
    }

    public IEnumerable<SysSystemStoredProcedure> SystemStoredProcedures
    {
      get { return GetObjects<SysSystemStoredProcedure>(DatabaseObjectSubClass.SystemStoredProcedure); }
    }

    public IEnumerable<SysEntry> TableChildObjects
    {
      get
      {
        // This is a full scan. Only table child objects that are not schema scoped are included.
        List<SysEntry> result = this.Where(se => !se.IsSchemaScoped && se is SysTableChildObject).ToList();
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysTableFunction> TableFunctions
    {
      get { return GetObjects<SysTableFunction>(DatabaseObjectSubClass.TableFunction); }
    }

    public IEnumerable<SysTable> Tables
    {
      get { return GetObjects<SysTable>(DatabaseObjectSubClass.Table); }
    }

    /// <summary>
    /// Gets the external tables.
    /// </summary>
    /// <value>The external tables.</value>
    public IEnumerable<SysExternalTable> ExternalTables
    {
      get
      {
        return GetObjects<SysExternalTable>(DatabaseObjectSubClass.ExternalTable);
      }
    }

    public IEnumerable<SysType> UserDefinedTypes
    {
      get
      {
        List<SysType> result = new List<SysType>();
        if (Contains(DatabaseObjectSubClass.Type))
        {
          // Only user-defined types are included, and system types are dropped.
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.Type).OfType
            <SysType>()
            .Where(st => st.IsUserDefined));
        }
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysEntry> Types
    {
      get
      {
        List<SysEntry> result = new List<SysEntry>();
        if (Contains(DatabaseObjectSubClass.Type))
        {
          // Both plain and assembly types are included, and sorted together.
          result.AddRange(_indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.Type));
        }
        if (Contains(DatabaseObjectSubClass.AssemblyType))
        {
          result.AddRange(
            _indexes.TypedObjects.AllEntriesForStorageHashCode((int) DatabaseObjectSubClass.AssemblyType));
        }
        result.Sort();
        return result;
      }
    }

    public IEnumerable<SysUserSystemStoredProcedure> UserSystemStoredProcedures
    {
      get { return GetObjects<SysUserSystemStoredProcedure>(DatabaseObjectSubClass.UserSystemStoredProcedure); }
    }

    public IEnumerable<SysView> Views
    {
      get { return GetObjects<SysView>(DatabaseObjectSubClass.View); }
    }

    public IEnumerable<SysXmlSchemaCollection> XmlSchemaCollections
    {
      get { return GetObjects<SysXmlSchemaCollection>(DatabaseObjectSubClass.XmlSchemaCollection); }
    }

    public SysDatabaseProperty Properties
    {
      get { return _properties; }
      internal set { _properties = value; }
    }

    /// <summary>
    /// Sets the static data.
    /// </summary>
    /// <param name="serverType">The server type.</param>
    /// <param name="serverVersion">The server version.</param>
    /// <param name="name">The name.</param>
    /// <param name="collation">The database collation.</param>
    /// <param name="serviceBrokerGuid">The service broker GUID.</param>
    /// <param name="serverName">Name of the server.</param>
    /// <param name="databaseName">Name of the database.</param>
    /// <param name="defaultSchemaName">The default schema name.</param>
    /// <param name="originalSource">The original source.</param>
    /// <param name="isAzure">Indicates server is of type Azure.</param>
    private void SetStaticData(DatabaseServerType serverType, DatabaseServerVersion serverVersion, string name,
      string collation, string serviceBrokerGuid, string serverName, string databaseName,
      string defaultSchemaName, string originalSource, bool isAzure)
    {
      _data.ServerType = serverType;
      _data.ServerVersion = serverVersion;
      _data.Name = name;
      _data.DatabaseCollationName = collation;
      _data.ServiceBrokerGuid = serviceBrokerGuid;
      _data.ServerName = serverName;
      _data.DatabaseName = databaseName;
      _data.DefaultSchemaName = defaultSchemaName;
      _data.OriginalSourcePlainText = originalSource;
      _data.IsAzure = isAzure;
    }

    /// <summary>
    /// Gets the default collation.
    /// </summary>
    /// <value>The default collation name.</value>
    public string DefaultCollation
    {
      get { return _data.DatabaseCollationName; }
    }

    /// <summary>
    /// Gets the original source.
    /// </summary>
    /// <value>The original source.</value>
    public string OriginalSource
    {
      get { return _data.OriginalSourcePlainText; }
    }

    /// <summary>
    /// Gets the name.
    /// </summary>
    /// <value>The name.</value>
    public string Name
    {
      get { return _data.Name; }
    }

    /// <summary>
    /// Gets the type of the server.
    /// </summary>
    public DatabaseServerType ServerType
    {
      get { return _data.ServerType; }
    }

    /// <summary>
    /// Gets the server version.
    /// </summary>
    /// <value>The server version.</value>
    public DatabaseServerVersion ServerVersion
    {
      get { return _data.ServerVersion; }
    }

    /// <summary>
    /// Gets the service broker GUID.
    /// </summary>
    /// <value>The service broker GUID.</value>
    public string ServiceBrokerGuid
    {
      get { return _data.ServiceBrokerGuid; }
    }

    /// <summary>
    /// Gets is azure
    /// </summary>
    /// <value>Is Azure</value>
    public bool IsAzure
    {
      get { return _data.IsAzure; }
    }

    /// <summary>
    /// Gets or sets the name of the server.
    /// </summary>
    /// <value>The name of the server.</value>
    public string ServerName
    {
      get { return _data.ServerName; }
      set { _data.ServerName = value; }
    }

    /// <summary>
    /// Gets the name of the database.
    /// </summary>
    /// <value>The name of the database.</value>
    public string DatabaseName
    {
      get { return _data.DatabaseName; }
    }

    /// <summary>
    /// Gets the default schema.
    /// </summary>
    /// <value>The default schema.</value>
    public string DefaultSchemaName
    {
      get { return _data.DefaultSchemaName; }
    }

    /// <summary>
    /// Determines whether the server and database names match the ones specified.
    /// </summary>
    /// <param name="serverName">Name of the server.</param>
    /// <param name="databaseName">Name of the database.</param>
    /// <returns>
    /// 	<c>true</c> if both target server and database match the respective name specified; otherwise, <c>false</c>.
    /// </returns>
    public bool Matches(string serverName, string databaseName)
    {
      // A null or empty argument matches any value, so Matches(null, null) is always true. Names
      // are compared ignoring case.
      return (string.IsNullOrEmpty(serverName) || string.Equals(serverName, _data.ServerName, StringComparison.OrdinalIgnoreCase)) &&
             (string.IsNullOrEmpty(databaseName) || string.Equals(databaseName, _data.DatabaseName, StringComparison.OrdinalIgnoreCase));
    }

    public object Tag { get; set; }

    public SchemaContainerData Data
    {
      get { return _data; }
    }

    /// <summary>
    /// Saves the snapshot.
    /// </summary>
    /// <param name="fileName">Name of the file.</param>
    /// <exception cref="System.OutOfMemoryException">There is insufficient memory available to load this container.
    /// </exception>
    public void SaveSnapshot(string fileName)
    {
      _data.WriteToXml(fileName);
    }

    /// <summary>
    /// Reflects all assembly objects.
    /// </summary>
    public void ReflectAllAssemblyObjects()
    {
      //1. Cache the assemblies for future reflection operations.
      //1..create a temporary file for each assembly.
      //1..load the assembly with the common runtime
      //1..store the assembly reference so future operations can lookup the object
      //
      //2.  Reflect the user-defined assembly types
      //
      Dictionary<int, System.Reflection.Assembly> assemblyCache = new Dictionary<int, System.Reflection.Assembly>();
      foreach (SysAssembly assembly in Assemblies)
      {
        // Each assembly's bytes are written to a new temporary file and loaded back from memory,
        // so each call gets its own assembly even when one with the same identity is loaded.
        string tempFile = Path.GetTempFileName();
        using (FileStream fs = new FileStream(tempFile, FileMode.Create))
        {
          using (BinaryWriter bw = new BinaryWriter(fs))
          {
            bw.Write(assembly.Content);
          }
        }
        System.Reflection.Assembly sqlAssembly = System.Reflection.Assembly.Load(File.ReadAllBytes(tempFile));
        try
        {
          // A failed delete is ignored, and the temporary file is left behind.
          File.Delete(tempFile);
        }
        catch (IOException)
        {
        }
        catch (NotSupportedException)
        {
        }
        catch (UnauthorizedAccessException)
        {
        }
        assembly.Reflect(sqlAssembly);
        // Two assemblies with the same AssemblyID make Dictionary.Add throw ArgumentException.
        assemblyCache.Add(assembly.AssemblyID, sqlAssembly);
      }

      foreach (SysAssemblyType assemblyType in AssemblyUserDefinedTypes)
      {
        System.Reflection.Assembly assembly;
        // Types whose assembly was not loaded above are left unreflected and raise no error.
        if (assemblyCache.TryGetValue(assemblyType.AssemblyId, out assembly))
        {
          assemblyType.Reflect(assembly);
        }
      }
      // Clearing the cache drops only this method's references. Loaded assemblies stay in the
      // application domain.
      assemblyCache.Clear();
    }

    #endregion
  }
}
