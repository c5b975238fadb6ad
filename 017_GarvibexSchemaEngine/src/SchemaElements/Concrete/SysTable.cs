using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Helper;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// A system table
    /// </summary>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public class SysTable : SysObject, IDataStorageObject, ITabularObject, ISchemaScopedObject, IEntry, IConstrainableObject, IResolvableTarget
    {
        private int _objectID;
        private int _principalID;
        private int _schemaID;
        private int _parentObjectID;
        private int _lobDataSpaceID;
        private int _filestreamDataSpaceID;
        private bool _usesAnsiNulls;
        private bool _isUserTable;
        private string _name = string.Empty;

        #region Serializable Properties

        /// <summary>
        /// Gets the columns.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysColumn> Columns => Container.GetColumnsForObject(this);

        /// <summary>
        /// Gets the indexes.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysIndexObject> Indexes => Container.GetIndexesForObject(_objectID);

        /// <summary>
        /// Gets the full text index.
        /// </summary>
        [XmlIgnore]
        public SysFullTextIndex FullTextIndex => Container.GetFullTextIndexForObject(_objectID);

        /// <summary>
        /// The index that stores the table data (may be a clustered index or a heap)
        /// </summary>
        [XmlIgnore]
        public SysIndexObject DataIndex => Container.GetIndex(_objectID, 1) ?? Container.GetIndex(_objectID, 0);

        /// <summary>
        /// Gets the triggers.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysEntry> Triggers => Container.GetTriggersForObject(_objectID);

        /// <summary>
        /// Gets a value indicating whether or not the object supports object alter or must be dropped and re-created.
        /// </summary>
        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter => AlterGenerationSupport.Extended;

        /// <summary>
        /// Gets the constraints.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysConstraint> Constraints => Container.GetChildObjects(_objectID, includeInboundForeignKeys: false, includeIndexes: false).OfType<SysConstraint>();

        /// <summary>
        /// The foreign keys that reference this table
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysForeignKeyConstraint> InboundForeignKeys =>
            Container.GetChildObjects(_objectID, includeInboundForeignKeys: true, includeIndexes: false).OfType<SysForeignKeyConstraint>().Where(sfk => sfk.ReferencedObjectID == _objectID);

        /// <summary>
        /// The foreign keys that originate on this table
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysForeignKeyConstraint> OutboundForeignKeys =>
            Container.GetChildObjects(_objectID, includeInboundForeignKeys: false, includeIndexes: false).OfType<SysForeignKeyConstraint>().Where(sfk => sfk.ParentObjectID == _objectID);

        /// <summary>
        /// The foreign keys that relate to this table, including in bound and out bound
        /// </summary>
        [XmlIgnore]
        public IEnumerable<SysForeignKeyConstraint> AllForeignKeys => Container.GetChildObjects(_objectID, includeInboundForeignKeys: true, includeIndexes: false).OfType<SysForeignKeyConstraint>();

        /// <summary>
        /// Gets a boolean indicating whether or not the table can be inserted into.
        /// </summary>
        [XmlIgnore]
        public bool IsInsertable => true;

        /// <summary>
        /// Gets a boolean indicating whether or not the table can be updated
        /// </summary>
        [XmlIgnore]
        public bool IsUpdatable => true;

        /// <summary>
        /// Gets a boolean indicating whether or not the table can be deleted from
        /// </summary>
        [XmlIgnore]
        public bool IsDeletable => true;

        /// <summary>
        /// Materializes this object as a resolved object using the containing resolvable object
        /// </summary>
        /// <param name="resolvableObject">The resolvable object that is creating this resolved object</param>
        /// <returns>The resolved object</returns>
        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject) => new SysTableSynonym(resolvableObject, this);

        /// <summary>
        /// Gets or sets the name of the table.
        /// </summary>
        /// <value>The name of the table.</value>
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Gets or sets the object id.
        /// </summary>
        /// <value>The object id.</value>
        public override int ObjectId
        {
            get { return _objectID; }
            set { _objectID = value; }
        }

        /// <summary>
        /// Gets or sets the principal id.
        /// </summary>
        /// <value>The principal id.</value>
        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }

        /// <summary>
        /// Gets or sets the schema id.
        /// </summary>
        /// <value>The schema id.</value>
        public override int SchemaId
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }

        /// <summary>
        /// Gets or sets the parent object ID.
        /// </summary>
        /// <value>The parent object ID.</value>
        public int ParentObjectID
        {
            get { return _parentObjectID; }
            set { _parentObjectID = value; }
        }

        /// <summary>
        /// Gets or sets the LOB data space ID.
        /// </summary>
        /// <value>The LOB data space ID.</value>
        public int LobDataSpaceID
        {
            get { return _lobDataSpaceID; }
            set { _lobDataSpaceID = value; }
        }

        /// <summary>
        /// Gets or sets the filestream data space ID.
        /// </summary>
        /// <value>The filestream data space ID.</value>
        public int FilestreamDataSpaceID
        {
            get { return _filestreamDataSpaceID; }
            set { _filestreamDataSpaceID = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [uses ansi nulls].
        /// </summary>
        /// <value><c>true</c> if [uses ansi nulls]; otherwise, <c>false</c>.</value>
        public bool UsesAnsiNulls
        {
            get { return _usesAnsiNulls; }
            set { _usesAnsiNulls = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is user table.
        /// </summary>
        /// <value><c>true</c> if this instance is user table; otherwise, <c>false</c>.</value>
        public bool IsUserTable
        {
            get { return _isUserTable; }
            set { _isUserTable = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is memory optimized.
        /// </summary>
        /// <value><c>true</c> if this instance is memory optimized; otherwise, <c>false</c>.</value>
        public bool IsMemoryOptimized { get; set; }

        /// <summary>
        /// Gets or sets the durability type.
        /// </summary>
        /// <value>The durability type.</value>
        public DurabilityType Durability { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this table is Remote Data Archive enabled.
        /// </summary>
        /// <value><c>true</c> if Remote Data Archive enabled; otherwise, <c>false</c>.</value>
        public bool IsRemoteDataArchiveEnabled { get; set; }

        /// <summary>
        /// Gets or sets the id of the history table,
        /// for temporal tables (System Versioning)
        /// </summary>
        public int HistoryTableId { get; set; }

        /// <summary>
        /// Gets or sets the temporal type.
        /// </summary>
        /// <value>The period type.</value>
        public TemporalType TemporalType { get; set; }

        /// <summary>
        /// Gets or sets the name of the period.
        /// </summary>
        /// <value>The name of the period.</value>
        public string PeriodName { get; set; }

        /// <summary>
        /// Gets or sets the period type.
        /// </summary>
        /// <value>The period type.</value>
        public PeriodType PeriodType { get; set; }

        /// <summary>
        /// Gets or sets the period start column id.
        /// </summary>
        /// <value>The period start column id.</value>
        public int PeriodStartColumnId { get; set; }

        /// <summary>
        /// Gets or sets the period end column id.
        /// </summary>
        /// <value>The period end column id.</value>
        public int PeriodEndColumnId { get; set; }

        /// <summary>
        /// Gets or sets the remote database id.
        /// </summary>
        /// <value>The remote database id.</value>
        public int RemoteDatabaseId { get; set; }

        /// <summary>
        /// Gets or sets the name of the remote table.
        /// </summary>
        /// <value>The name of the remote table.</value>
        public string RemoteTableName { get; set; }

        /// <summary>
        /// Gets or sets the remote data archive filter predicate.
        /// </summary>
        /// <value>The remote data archive filter predicate.</value>
        public string RemoteDataArchiveFilterPredicate { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SysTable">SysTable</see> class.
        /// </summary>
        public SysTable()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SysTable">SysTable</see> class, based on
        /// another <see cref="SysTable">SysTable</see> object.
        /// </summary>
        /// <param name="sourceObject">A <see cref="SysTable">SysTable</see> object, whose values will be copied from.</param>
        public SysTable(SysTable sourceObject)
        {
            Container = sourceObject.Container;
            _name = sourceObject.Name;
            _objectID = sourceObject.ObjectId;
            _principalID = sourceObject.PrincipalId;
            _schemaID = sourceObject.SchemaId;
            _parentObjectID = sourceObject.ParentObjectID;
            _lobDataSpaceID = sourceObject.LobDataSpaceID;
            _filestreamDataSpaceID = sourceObject.FilestreamDataSpaceID;
            _usesAnsiNulls = sourceObject.UsesAnsiNulls;
            _isUserTable = sourceObject.IsUserTable;
            IsMemoryOptimized = sourceObject.IsMemoryOptimized;
            Durability = sourceObject.Durability;
            IsRemoteDataArchiveEnabled = sourceObject.IsRemoteDataArchiveEnabled;
            HistoryTableId = sourceObject.HistoryTableId;
            TemporalType = sourceObject.TemporalType;
            PeriodName = sourceObject.PeriodName;
            PeriodType = sourceObject.PeriodType;
            PeriodStartColumnId = sourceObject.PeriodStartColumnId;
            PeriodEndColumnId = sourceObject.PeriodEndColumnId;
            RemoteDatabaseId = sourceObject.RemoteDatabaseId;
            RemoteTableName = sourceObject.RemoteTableName;
            RemoteDataArchiveFilterPredicate = sourceObject.RemoteDataArchiveFilterPredicate;
        }

        private SysTable(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        /// <summary>
        /// Initializes from data reader.
        /// </summary>
        /// <param name="dataReader">The data reader.</param>
        /// <returns><c>false</c> when done reading</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1307:SpecifyStringComparison", MessageId = "System.String.IndexOf(System.String)",
            Justification = "This string processing is used in a very isolated manner and does not leak out to any other vulnerable areas.")]
        public override bool FromDataReader(IDataReader dataReader)
        {
            #region Core Values

            if (!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);
            if (!dataReader.IsDBNull(1)) _objectID = dataReader.GetInt32(1);
            if (!dataReader.IsDBNull(2)) _principalID = dataReader.GetInt32(2);
            if (!dataReader.IsDBNull(3)) _schemaID = dataReader.GetInt32(3);
            if (!dataReader.IsDBNull(4)) _parentObjectID = dataReader.GetInt32(4);
            if (!dataReader.IsDBNull(5)) _lobDataSpaceID = dataReader.GetInt32(5);
            if (!dataReader.IsDBNull(6)) _filestreamDataSpaceID = dataReader.GetInt32(6);
            if (!dataReader.IsDBNull(7)) _usesAnsiNulls = dataReader.GetBoolean(7);
            if (!dataReader.IsDBNull(8)) _isUserTable = dataReader.GetBoolean(8);

            IsMemoryOptimized = dataReader.GetBooleanIfAvailable(9);
            Durability = (DurabilityType)dataReader.GetByteIfAvailable(10);
            IsRemoteDataArchiveEnabled = dataReader.GetBooleanIfAvailable(11);
            HistoryTableId = dataReader.GetInt32IfAvailable(12);
            TemporalType = (TemporalType)dataReader.GetByteIfAvailable(13);
            PeriodName = dataReader.GetStringIfAvailable(14);
            PeriodType = (PeriodType)dataReader.GetByteIfAvailable(15);
            PeriodStartColumnId = dataReader.GetInt32IfAvailable(16);
            PeriodEndColumnId = dataReader.GetInt32IfAvailable(17);
            RemoteDatabaseId = dataReader.GetInt32IfAvailable(18);
            RemoteTableName = dataReader.GetStringIfAvailable(19);
            RemoteDataArchiveFilterPredicate = dataReader.GetStringIfAvailable(20);

            #endregion

            return !dataReader.Read();
        }

        #endregion

        #region Public and Overridden Methods

        /// <summary>
        /// Compares a given <see cref="SchemaEntry">SchemaEntry</see> object to itself and returns an
        /// indication of (if at all) how the two differ. The entity provided in the parameter list
        /// is the baseline.
        /// </summary>
        /// <param name="entry">A baseline <see cref="SchemaEntry">SchemaEntry</see> object to compare to self.</param>
        /// <param name="options">The <see cref="ComparisonOptions">ComparisonOptions</see> that are used to control how objects are compared with one
        /// another.</param>
        /// <param name="additionalDifferences"></param>
        /// <param name="differenceFields">If this method returns <see langword="false" />, return a list, otherwise <see langword="null" />.</param>
        /// <returns>Returns <see langword="true" /> if this object is equal to <paramref name="entry" />, or <see langword="false" />
        /// if they differ. An out parameter <paramref name="differenceFields" /> is used to list the
        /// individual fields that differ if <see langword="false" /> is returned.</returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysTable))
            {
                differenceFields = null;
                return false;
            }

            var typedEntry = entry as SysTable;
            List<SchemaDifferenceField> differences = null;
            bool isNotDifferent = true;

            if (!options.IgnoreObjectPrincipals)
            {
                if (!ComparisonHelper.CompareString(
                    Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID),
                    typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedEntry._principalID),
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "PrincipalID",
                            "principal_id",
                            Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID),
                            typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, typedEntry._principalID),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (!ComparisonHelper.CompareString(
                Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID),
                typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, typedEntry._schemaID),
                options.UseCaseSensitiveMatching))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "SchemaID",
                        "schema_id",
                        Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID),
                        typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, typedEntry._schemaID),
                        FieldDifferenceType.MainEntry)
                    );
                isNotDifferent = false;
            }

            if (!options.IgnoreFileGroupAssignments)
            {
                if (!ComparisonHelper.CompareString(
                    Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _lobDataSpaceID),
                    typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, typedEntry._lobDataSpaceID),
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "LobDataSpaceID",
                            "lob_data_space_id",
                            Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _lobDataSpaceID),
                            typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, typedEntry._lobDataSpaceID),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (!options.IgnoreFileGroupAssignments)
            {
                if (!ComparisonHelper.CompareString(
                    Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _filestreamDataSpaceID),
                    typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, typedEntry._filestreamDataSpaceID),
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "FilestreamDataSpaceID",
                            "filestream_data_space_id",
                            Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _filestreamDataSpaceID),
                            typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, typedEntry._filestreamDataSpaceID),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (!options.IgnoreAnsiNulls)
            {
                if (_usesAnsiNulls != typedEntry._usesAnsiNulls)
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "UsesAnsiNulls",
                            "uses_ansi_nulls",
                            _usesAnsiNulls.ToString(),
                            typedEntry._usesAnsiNulls.ToString(),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (!options.IgnoreIdentityProperty)
            {
                SysColumn firstIdentity = null;
                foreach (var c in Columns.Where(c => c.IsIdentity))
                {
                    firstIdentity = c;
                    break;
                }
                SysColumn secondIdentity = null;
                foreach (var c in typedEntry.Columns.Where(c => c.IsIdentity))
                {
                    secondIdentity = c;
                    break;
                }

                var firstHasIdentity = firstIdentity != null;
                var secondHasIdentity = secondIdentity != null;

                if (firstHasIdentity != secondHasIdentity)
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "HasIdentity",
                            "has_identity",
                            firstHasIdentity.ToString(),
                            secondHasIdentity.ToString(),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
                else if (firstHasIdentity && secondHasIdentity && !options.IgnoreIdentitySeedAndIncrement)
                {
                    if (firstIdentity.IdentitySeed.ToString() != secondIdentity.IdentitySeed.ToString())
                    {
                        if (differences == null) differences = new List<SchemaDifferenceField>();
                        differences.Add(
                            new SchemaDifferenceField(
                                "IdentitySeed",
                                "identity_seed",
                                firstIdentity.IdentitySeed.ToString(),
                                secondIdentity.IdentitySeed.ToString(),
                                FieldDifferenceType.MainEntry)
                        );
                        isNotDifferent = false;
                    }
                    if (firstIdentity.IdentityIncrement.ToString() != secondIdentity.IdentityIncrement.ToString())
                    {
                        if (differences == null) differences = new List<SchemaDifferenceField>();
                        differences.Add(
                            new SchemaDifferenceField(
                                "IdentityIncrement",
                                "identity_increment",
                                firstIdentity.IdentityIncrement.ToString(),
                                secondIdentity.IdentityIncrement.ToString(),
                                FieldDifferenceType.MainEntry)
                        );
                        isNotDifferent = false;
                    }
                }
            }

            if (IsMemoryOptimized != typedEntry.IsMemoryOptimized)
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "IsMemoryOptimized",
                        "is_memory_optimized",
                        IsMemoryOptimized.ToString(),
                        typedEntry.IsMemoryOptimized.ToString(),
                        FieldDifferenceType.MainEntry)
                );
                isNotDifferent = false;
            }

            if (Durability != typedEntry.Durability)
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "Durability",
                        "durability",
                        Durability.ToString(),
                        typedEntry.Durability.ToString(),
                        FieldDifferenceType.MainEntry)
                );
                isNotDifferent = false;
            }

            if (TemporalType != typedEntry.TemporalType)
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "TemporalType",
                        "temporal_type",
                        TemporalType.ToString(),
                        typedEntry.TemporalType.ToString(),
                        FieldDifferenceType.MainEntry)
                );
                isNotDifferent = false;
            }

            if (HistoryTableId != 0 || typedEntry.HistoryTableId != 0)
            {
                if (!ComparisonHelper.CompareString(
                    Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, HistoryTableId),
                    typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, typedEntry.HistoryTableId),
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "HistoryTableId",
                            "history_table_id",
                            Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, HistoryTableId),
                            typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, typedEntry.HistoryTableId),
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (PeriodStartColumnId != 0 || typedEntry.PeriodStartColumnId != 0)
            {
                var cn = Columns.Where(x => x.ColumnID == PeriodStartColumnId).Select(x => x.Name).FirstOrDefault();
                var oth = typedEntry.Columns.Where(x => x.ColumnID == typedEntry.PeriodStartColumnId).Select(x => x.Name).FirstOrDefault();
                if (!ComparisonHelper.CompareString(
                    cn,
                    oth,
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "PeriodStartColumnId",
                            "period_start_column_id",
                            cn,
                            oth,
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (PeriodEndColumnId != 0 || typedEntry.PeriodEndColumnId != 0)
            {
                var cn = Columns.Where(x => x.ColumnID == PeriodEndColumnId).Select(x => x.Name).FirstOrDefault();
                var oth = typedEntry.Columns.Where(x => x.ColumnID == typedEntry.PeriodEndColumnId).Select(x => x.Name).FirstOrDefault();
                if (!ComparisonHelper.CompareString(
                    cn, oth,
                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null) differences = new List<SchemaDifferenceField>();
                    differences.Add(
                        new SchemaDifferenceField(
                            "PeriodEndColumnId",
                            "period_end_column_id",
                            cn,
                            oth,
                            FieldDifferenceType.MainEntry)
                    );
                    isNotDifferent = false;
                }
            }

            if (IsRemoteDataArchiveEnabled != typedEntry.IsRemoteDataArchiveEnabled)
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "IsRemoteDataArchiveEnabled",
                        "is_remote_data_archive_enabled",
                        IsRemoteDataArchiveEnabled.ToString(CultureInfo.CurrentCulture),
                        typedEntry.IsRemoteDataArchiveEnabled.ToString(CultureInfo.CurrentCulture),
                        FieldDifferenceType.MainEntry)
                );
                isNotDifferent = false;
            }

            if (!ComparisonHelper.CompareString(
                RemoteDataArchiveFilterPredicate, typedEntry.RemoteDataArchiveFilterPredicate,
                options.UseCaseSensitiveMatching))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "RemoteDataArchiveFilterPredicate",
                        "remote_data_archive_filter_predicate",
                        RemoteDataArchiveFilterPredicate,
                        typedEntry.RemoteDataArchiveFilterPredicate,
                        FieldDifferenceType.MainEntry)
                    );
                isNotDifferent = false;
            }

            if (ComparisonHelper.CompareTableColumns(this, typedEntry, additionalDifferences, options))
            {
                if (differences == null) differences = new List<SchemaDifferenceField>();
                differences.Add(
                    new SchemaDifferenceField(
                        "ColumnOrder",
                        "column_order",
                        "The column order differs, meaning the entity must be re-built",
                        string.Empty,
                        FieldDifferenceType.SubEntryOrder)
                    );
                isNotDifferent = false;
            }

            differenceFields = differences;
            return isNotDifferent;
        }

        #endregion

        #region Abstract Method Implementations

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var refs = new List<SysEntry>();

                var s = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (s != null)
                    refs.Add(s);

                var p = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (p != null)
                    refs.Add(p);

                if (IsMemoryOptimized)
                {
                    var memoryOptimizedFilegroup = Container.FileGroups.FirstOrDefault(x => x.Type == DataSpaceType.MemoryOptimizedDataFilegroup);
                    if (memoryOptimizedFilegroup != null)
                        refs.Add(memoryOptimizedFilegroup);
                }

                var lobSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _lobDataSpaceID);
                if (lobSpace != null) refs.Add(lobSpace);
                var filestreamSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _filestreamDataSpaceID);
                if (filestreamSpace != null) refs.Add(filestreamSpace);

                var historyTable = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, HistoryTableId);
                if (historyTable != null) refs.Add(historyTable);

                var remoteDatabase = Container.GetClassedObject(DatabaseObjectClass.RemoteDatabase, RemoteDatabaseId);
                if (remoteDatabase != null) refs.Add(remoteDatabase);

                refs.AddRange(this.ReferencedObjects());

                var index = DataIndex;
                if (index != null)
                {
                    var ds = Container.GetClassedObject(DatabaseObjectClass.DataSpace, index.DataSpaceId);
                    if (ds != null)
                        refs.Add(ds);
                }

                foreach (var c in Constraints)
                {
                    var dc = c as SysDefinableConstraint;
                    if (dc != null)
                    {
                        foreach (var o in dc.ReferencedExecutableObjects)
                        {
                            if (o is SysScalarFunction || o is SysAssemblyScalarFunction || o is SysSynonym)
                            {
                                if (!refs.Contains(o))
                                    refs.Add(o);
                            }
                        }
                        foreach (var x in dc.ReferencedXmlSchemaCollections)
                        {
                            if (!refs.Contains(x))
                                refs.Add(x);
                        }
                    }
                }

                return refs;
            }
        }

        /// <summary>
        /// The parent object entity, if one exists.  Cannot be null for subobjects.
        /// </summary>
        /// <value>The parent object.</value>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal => Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);

        /// <summary>
        /// The primary ID of the object. E.g. object_id or session_id, etc.
        /// </summary>
        /// <value>The object major id.</value>
        [XmlIgnore]
        public override int ObjectMajorId => _objectID;

        /// <summary>
        /// The minor ID of the object. E.g. column_id if this is a column, index_id if this is an index, etc. Only for subobjects, similar to based_object_id of an index
        /// </summary>
        /// <value>The object minor id.</value>
        [XmlIgnore]
        public override int ObjectMinorId => 0;

        /// <summary>
        /// The name of the object
        /// </summary>
        /// <value>The name of the object.</value>
        [XmlIgnore]
        public override string ObjectName => _name;

        /// <summary>
        /// Usually the longest parent object based key, e.g. this is 'schema_id' for a stored procedure as the stored procedure does not have a parent object, but the schema would be what is in the fine-grained identity. For other parent objects, such as synonyms, triggers, functions, etc. it is the object_id of the object.
        /// </summary>
        /// <value>The parent object major id.</value>
        [XmlIgnore]
        public override int ParentObjectMajorId => _parentObjectID;

        /// <summary>
        /// The schema ID of the object
        /// </summary>
        /// <value>The object schema id.</value>
        [XmlIgnore]
        public override int ObjectSchemaId => _schemaID;

        /// <summary>
        /// The principal_id of the object owner
        /// </summary>
        /// <value>The object principal id.</value>
        [XmlIgnore]
        public override int ObjectPrincipalId => _principalID;

        /// <summary>
        /// Gets the OBJECT sub-class.
        /// </summary>
        /// <value>The object class.</value>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.ObjectOrColumn;

        /// <summary>
        /// Gets the object sub class.
        /// </summary>
        /// <value>The object sub class.</value>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.Table;

        /// <summary>
        /// Gets the minimum compatibility level.
        /// </summary>
        /// <value>The minimum compatibility level.</value>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2000;

        /// <summary>
        /// This method determines if the object type is transactable against the target version.
        /// Note that some objects are transactable with one version of SQL Server but not another.
        /// </summary>
        /// <param name="serverVersion">The server version.</param>
        /// <returns>The IsTransactable result for the current object against the server version.</returns>
        public override bool IsTransactable(DatabaseServerVersion serverVersion) => !IsMemoryOptimized;

        /// <summary>
        /// Gets the non transactable description.
        /// </summary>
        /// <value>The non transactable description.</value>
        public override string NonTransactableDescription => Strings.SysTable_Memory_optimized_tables_cannot_be_created_within_a_transaction;

        /// <summary>
        /// Gets a value indicating whether this object requires dependency checking.
        /// </summary>
        /// <value>
        /// <c>true</c> if requires dependency checking; otherwise, <c>false</c>.
        /// </value>
        /// <remarks>
        /// If set to false, the object will always be evaluated for a drop during schema
        /// compare regardless if another object references it.  Generally, objects with this
        /// set to <c>false</c> always have a definition script if they are dropped and can
        /// be dropped safety.
        /// 
        /// If set to <c>true</c>, the object will be included in the dependency checks and
        /// appropriate dependency events will be raised for those objects that require
        /// a drop.
        /// </remarks>
        [XmlIgnore]
        public override bool RequiresDependencyChecking => false;

        /// <summary>
        /// Represented noun for the current instance of the entry.  Example - Stored Procedure
        /// </summary>
        /// <value>The representative noun.</value>
        [XmlIgnore]
        public override string RepresentativeNoun => "Table";

        /// <summary>
        /// Represented plural for the current instance of the entry.  Example - Stored Procedures
        /// </summary>
        /// <value>The representative plural.</value>
        [XmlIgnore]
        public override string RepresentativePlural => "Tables";

        /// <summary>
        /// Gets the icon.
        /// </summary>
        /// <value>The icon.</value>
        [XmlIgnore]
        public override System.Drawing.Image Icon => Resources.SysTable;

        /// <summary>
        /// Gets a value indicating whether the object is comparable for schema compare purposes.
        /// </summary>
        /// <value><c>true</c> if this instance is comparable; otherwise, <c>false</c>.</value>
        [XmlIgnore]
        public override bool IsComparable => _parentObjectID == 0 && _isUserTable;

        /// <summary>
        /// Gets a value indicating whether the database object is owned or not.
        /// </summary>
        /// <value><c>true</c> if this instance has owner; otherwise, <c>false</c>.</value>
        [XmlIgnore]
        public override bool HasOwner => true;

        /// <summary>
        /// Gets a value indicating whether the database object is schema scoped
        /// or not.
        /// </summary>
        /// <value><c>true</c> if this instance is schema scoped; otherwise, <c>false</c>.</value>
        [XmlIgnore]
        public override bool IsSchemaScoped => true;

        #region Script Generation

        /// <summary>
        /// Outputs a forward script in T-SQL that, if run, will re-create or drop the object as specified
        /// from the script type parameter.  Because of limitations of certain versions of SQL Server, some
        /// object types may extend scripting beyond the scope of just the object and will include
        /// dependent elements such as constraints, indexes, etc.  The return type is a list of strings.
        /// This makes the script more durable while still preserving its element-by-element processing
        /// functionality.
        /// </summary>
        /// <param name="generationType">The type of script to generate.</param>
        /// <param name="options">The options.</param>
        /// <param name="serverVersion">The server version.</param>
        /// <returns>Information about the scripts.</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            var str = new StringBuilder(256);
            var warnings = new List<ScriptGenerationWarning>(0);
            var scripts = new List<string>();

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                {
                    if (HistoryTableId != 0)
                    {
                        str.Append("ALTER TABLE ");
                        str.Append(ObjectQualifiedName);
                        str.Append(" SET (SYSTEM_VERSIONING = OFF)");
                        scripts.Add(str.ToString());
                        str.Length = 0;
                    }
                    str.Append("DROP TABLE ");
                    str.Append(ObjectQualifiedName);
                    scripts.Add(str.ToString());
                    break;
                }
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                {
                    // Get the data index for later
                    var index = Container.GetIndex(_objectID, 1) ?? Container.GetIndex(_objectID, 0);

                    str.Append("CREATE TABLE ");
                    str.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    str.Append(".");
                    str.Append(_name.DelimitSqlIdentifier());
                    str.AppendLine(" (");

                    bool usesTextImage = false;
                    foreach (var column in Columns)
                    {
                        str.Append("  ");
                        str.Append(column.Name.DelimitSqlIdentifier());
                        str.Append(" ");
                        bool columnUsesTextImage;
                        var columnType = column.DescribeDataType(options, serverVersion, warnings, false, false, false, false, false, false, out columnUsesTextImage);
                        usesTextImage |= columnUsesTextImage;
                        str.Append(columnType);
                        
                        if (options.EmitTableConstraintsInLine && column.DefaultObjectID > 0)
                        {
                            if (Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, column.DefaultObjectID) is SysDefaultConstraint defaultConstraint)
                            {
                                var def = defaultConstraint.Script(ScriptGenerationType.Create, options, serverVersion, true);
                                if (def.Scripts.Count > 0)
                                {
                                    str.Append(" ");
                                    str.Append(def.Scripts[0].Replace(Environment.NewLine, " "));
                                }
                                defaultConstraint.PreEmitted = true;
                                if (defaultConstraint.EquivalentObject != null)
                                {
                                    defaultConstraint.EquivalentObject.PreEmitted = true;
                                }
                            }
                        }
                        str.AppendLine(",");
                    }

                    // [column] PERIOD FOR SYSTEM_TIME ([start], [end])
                    if (PeriodStartColumnId != 0 && PeriodEndColumnId != 0)
                    {
                        var cStart = Columns.Where(x => x.ColumnID == PeriodStartColumnId).Select(x => x.Name).FirstOrDefault();
                        var cEnd = Columns.Where(x => x.ColumnID == PeriodEndColumnId).Select(x => x.Name).FirstOrDefault();
                        if (cStart != null && cEnd != null)
                        {
                            str.Append("  PERIOD FOR SYSTEM_TIME (").Append(cStart.DelimitSqlIdentifier()).Append(", ").Append(cEnd.DelimitSqlIdentifier()).AppendLine("),");
                        }
                    }

                    var inLineScripts = new List<ScriptStorage>();

                    // If we are emitting all key-like constraints in line, don't emit them later as separate create statements within the generator.
                    var fsTable = _filestreamDataSpaceID > 0;
                    if (IsMemoryOptimized || fsTable || options.EmitTableConstraintsInLine)
                    {
                        var constraintsToEmitInline = new List<SysConstraint>();
                        // PKs, uniques and non-enabled check constraints
                        foreach (var constraint in Constraints)
                        {
                            // Filter out FKs for non-navigational-safe generation
                            if (constraint is SysForeignKeyConstraint && Container.Mode != ContainerMode.Navigation)
                            {
                                continue;
                            }

                            // Filter out defaults, since they are already specified inline for each column
                            if (constraint is SysDefaultConstraint)
                            {
                                continue;
                            }

                            // Determine table level/global settings that may affect whether a constraint makes sense to emit inline
                            var isUnique = constraint is SysUniqueConstraint;
                            var isPrimaryKey = constraint is SysPrimaryKeyConstraint;
                            if (options.EmitTableConstraintsInLine || (isUnique && fsTable) || (isPrimaryKey && fsTable) || (IsMemoryOptimized && (isUnique || isPrimaryKey)))
                            {
                                if ((IsMemoryOptimized || constraint.IsCreatable) || fsTable)
                                {
                                    constraintsToEmitInline.Add(constraint);
                                }
                            }
                        }

                        foreach (var constraint in constraintsToEmitInline)
                        {
                            ScriptStorage script = constraint.Script(ScriptGenerationType.Create, options, serverVersion, true);
                            if (script.Scripts.Count > 0)
                                inLineScripts.Add(script);
                            if (script.Scripts.Count > 1)
                            {
                                for (int i = 1; i < script.Scripts.Count; i++)
                                    scripts.Add(script.Scripts[i]);
                            }
                            constraint.PreEmitted = true;
                            if (constraint.EquivalentObject != null)
                            {
                                constraint.EquivalentObject.PreEmitted = true;
                            }
                        }
                    }

                    if (IsMemoryOptimized)
                    {
                        // Indexes
                        foreach (var memoryIndex in Container.GetIndexesForObject(ObjectMajorId).OfType<SysIndex>())
                        {
                            // Exclude PKs and UQs from indexes if they are to be emitted inline
                            if (!memoryIndex.IsUniqueConstraint && !memoryIndex.IsPrimaryKey)
                            {
                                ScriptStorage script = memoryIndex.Script(ScriptGenerationType.Create, options, serverVersion, true);
                                if (script.Scripts.Count > 0)
                                    inLineScripts.Add(script);
                                if (script.Scripts.Count > 1)
                                {
                                    for (int i = 1; i < script.Scripts.Count; i++)
                                        scripts.Add(script.Scripts[i]);
                                }
                                memoryIndex.PreEmitted = true;
                                if (memoryIndex.EquivalentObject != null)
                                {
                                    memoryIndex.EquivalentObject.PreEmitted = true;
                                }
                            }
                        }
                    }

                    for (int i = 0; i < inLineScripts.Count; i++)
                    {
                        str.Append("  ");
                        str.Append(inLineScripts[i].Scripts[0].Replace(Environment.NewLine, Environment.NewLine + "  "));
                        if (i < inLineScripts.Count - 1)
                            str.AppendLine(",");
                        else
                            str.AppendLine();
                    }

                    str.Append(")");

                    if (!IsMemoryOptimized && !options.IsAzureTarget)
                    {
                        var dataSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, index.DataSpaceId);
                        if (dataSpace != null)
                        {
                            str.Append(" ON ");
                            if (dataSpace is SysPartitionScheme)
                            {
                                str.Append(dataSpace.ObjectName.DelimitSqlIdentifier());
                                str.Append(" (");
                                if (index is SysIndex)
                                {
                                    foreach (var column in ((index as SysIndex).IndexColumns).Where(sic => sic.PartitionOrdinal > 0))
                                    {
                                        str.Append(Container.GetColumnName(ObjectId, column.ColumnID));
                                        break;
                                    }
                                }
                                str.Append(")");
                            }
                            else
                                str.Append(dataSpace.ObjectName.DelimitSqlIdentifier());
                        }
                    }
                    if (_lobDataSpaceID > 0 && usesTextImage && !options.IsAzureTarget)
                    {
                        var lobSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _lobDataSpaceID);
                        if (lobSpace != null)
                        {
                            str.AppendLine();
                            str.Append("TEXTIMAGE_ON ");
                            str.Append(lobSpace.ObjectName.DelimitSqlIdentifier());
                        }
                    }
                    if (_filestreamDataSpaceID > 0 && !options.IsAzureTarget)
                    {
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                        {
                            var filestreamSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _filestreamDataSpaceID);
                            if (filestreamSpace != null)
                            {
                                str.AppendLine();
                                str.Append("FILESTREAM_ON ");
                                str.Append(filestreamSpace.ObjectName.DelimitSqlIdentifier());
                            }
                        }
                        else
                        {
                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysTable_FILESTREAM_columns_only_supported_in_SQL_Server_2008_or_higher__FILESTREAM_data_space_not_specified_for_table__0__, ObjectDesriptiveName), this));
                        }
                    }
                    var withClauses = new List<string>();
                    if (IsMemoryOptimized)
                    {
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2014))
                        {
                            withClauses.Add("MEMORY_OPTIMIZED = ON");
                            withClauses.Add(string.Format(CultureInfo.InvariantCulture,
                                "DURABILITY = {0}", Durability.GetSql()));
                        }
                        else
                        {
                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High,
                                string.Format(CultureInfo.CurrentCulture,
                                    Strings.SysTable_Memory_optimized_tables_only_supported_in_SQL_Server_2014_or_higher__Memory_optimized_not_specified_for_table__0__,
                                    ObjectDesriptiveName), this));
                        }
                    }
                    if (HistoryTableId != 0)
                    {
                        // SYSTEM_VERSIONING = ON(HISTORY_TABLE = [database_name].[schema_name].[table_name], DATA_CONSISTENCY_CHECK = ON)
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2016))
                        {
                            var historyTable = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, HistoryTableId) as SysTable;
                            if (historyTable != null)
                            {
                                withClauses.Add(string.Format(CultureInfo.InvariantCulture,
                                "SYSTEM_VERSIONING = ON (HISTORY_TABLE = {0})", historyTable.ObjectQualifiedName));
                            }
                        }
                        else
                        {
                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High,
                                string.Format(CultureInfo.CurrentCulture,
                                    Strings.SysTable_Script_System_versioned_tables_only_supported_in_SQL_Server_2016_or_higher__System_versioned_not_specified_for_table__0__,
                                    ObjectDesriptiveName), this));
                        }
                    }
                    if (withClauses.Any())
                    {
                        str.AppendLine();
                        str.Append("WITH (");
                        for (int wc = 0; wc < withClauses.Count; wc++)
                        {
                            string c = withClauses[wc];
                            bool isLast = wc >= withClauses.Count - 1;
                            str.Append(c);
                            if (isLast)
                                str.Append(")");
                            else
                                str.AppendLine(",").Append("      ");
                        }
                    }

                    str.Append(";");

                    scripts.Insert(0, str.ToString());
                    str.Length = 0;

                    if (IsRemoteDataArchiveEnabled)
                    {
                        if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2016))
                        {
                            // ALTER TABLE [table_name]
                            // SET ( REMOTE_DATA_ARCHIVE = ON ( filter_predicate, MIGRATION_STATE = { OUTBOUND | PAUSED } ) )
                            str.Append("ALTER TABLE ").AppendLine(ObjectQualifiedName)
                                .AppendLine("SET (REMOTE_DATA_ARCHIVE = ON")
                                .Append("      (");
                            if (!string.IsNullOrWhiteSpace(RemoteDataArchiveFilterPredicate))
                            {
                                str.Append("FILTER_PREDICATE = ").Append(RemoteDataArchiveFilterPredicate)
                                    .AppendLine(",").Append("       ");
                            }
                            str.Append("MIGRATION_STATE = OUTBOUND));");
                            scripts.Add(str.ToString());
                        }
                        else
                        {
                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High,
                                string.Format(CultureInfo.CurrentCulture,
                                    Strings.SysTable_Script_Remote_data_archive__stretch_database__only_supported_in_SQL_Server_2016_or_higher__Remote_data_archive_not_specified_for_table__0__,
                                    ObjectDesriptiveName), this));
                        }
                    }

                    break;
                }
            }

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                {
                    // AlterBase not set as this reference gets created before important
                    // parts of the entry are set: Principal, Schema, Down
                    return new ScriptStorage(scripts, warnings, this, serverVersion, generationType);
                }
                default:
                    return new ScriptStorage(scripts, warnings, this, serverVersion, generationType, true, UsesAnsiNulls);
            }
        }

        #endregion

        /// <summary>
        /// Validates the specified entry as an equivalent match to this object.
        /// Should be implemented if a match can be made in another manner than
        /// simply the object name.
        /// </summary>
        /// <param name="entry">The entry to check for equality.</param>
        /// <param name="options">Comparison options</param>
        /// <returns>Value indicating whether or not the objects are equal.</returns>
        protected override bool ValidateEquivalentObject(SysEntry entry, ComparisonOptions options)
        {
            if (entry is SysTable comparand)
            {
                var baseCols = new HashSet<string>(this.Columns.Select(sc => sc.Name), options.UseCaseSensitiveMatching ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase);
                return comparand.Columns.Select(sc => sc.Name).Any(baseCols.Contains);
            }
            return false;
        }

        /// <summary>
        /// Gets a string for an object needing to select a count of MajorID and MinorID from
        /// itself to determine if it exists or not.
        /// </summary>
        /// <param name="serverVersion">A server version as defined in DatabaseServerVersion.</param>
        /// <returns>Presence check SQL for the object.</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            var sb = new StringBuilder(128);
            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                sb.Append("SELECT * FROM [sysobjects] ");
                sb.Append("WHERE ");
                sb.Append("[id] = OBJECT_ID(N'");
                sb.Append(ObjectQualifiedName.EscapeSqlQuotes());
                sb.Append("')");
                sb.Append(" AND OBJECTPROPERTY([id], 'IsUserTable') = 1");
            }
            else
            {
                sb.Append("SELECT * FROM [sys].[tables] ");
                sb.Append("WHERE ");
                sb.Append("[object_id] = OBJECT_ID(N'");
                sb.Append(ObjectQualifiedName.EscapeSqlQuotes());
                sb.Append("')");
                sb.Append(" AND OBJECTPROPERTY([object_id], 'IsUserTable') = 1");
            }
            return sb.ToString();
        }

        /// <summary>
        /// Gets the highest DatabaseServerVersion required by any attribute or aspect of the current
        /// instance of the entry.
        /// </summary>
        /// <value>A compatibility level as defined in <c>Enum DatabaseServerVersion</c>.</value>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                var highest = DatabaseServerVersion.SqlServer2000;
                foreach (var column in Columns)
                {
                    var columnValue = column.CompatibilityLevel;
                    if (VersionHelper.IsHigherThan(columnValue, highest))
                    {
                        highest = columnValue;
                    }
                }

                if (_filestreamDataSpaceID != 0)
                {
                    if (VersionHelper.IsLowerThan(highest, DatabaseServerVersion.SqlServer2008))
                    {
                        highest = DatabaseServerVersion.SqlServer2008;
                    }
                }

                return highest;
            }
        }

        #endregion
    }
}
