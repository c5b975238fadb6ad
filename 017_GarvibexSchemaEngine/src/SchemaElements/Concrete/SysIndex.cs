namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Collections.Generic;
	using System.Linq;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Globalization;
    using System.Text;
    using System.Xml.Serialization;
    using GarbeNix.Common.Sql;
    using GarbeNix.Common.Sql.Helper;
    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Enumerations.SchemaElements;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
        using Garvibex.SchemaEngine.Properties;
    
    // ReSharper disable RedundantNameQualifier
    // ReSharper disable InconsistentNaming
    
    /// <summary>
    ///  System Index Definition Class
    /// </summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator","1")]    
    public sealed class SysIndex : SysIndexObject
    {
        private int _objectID;
        private int _indexID;
        private bool _isClustered;
        private bool _isUnique;
        private int _dataSpaceID;
        private bool _ignoreDupKey;
        private bool _isPrimaryKey;
        private bool _isUniqueConstraint;
        private byte _fillFactor;
        private bool _isPadded;
        private bool _isDisabled;
        private bool _isHypothetical;
        private bool _allowRowLocks;
        private bool _allowPageLocks;
        private bool _hasFilter;
        private bool _statisticsNorecompute;
        private DataCompression _dataCompression;
        private bool _isUserIndex;
        private string _name = string.Empty;
        private string _filterDefinition = string.Empty;
        private List<SysIndexColumn> _indexColumns = new List<SysIndexColumn>();

        #region Properties
        /// <summary>
        /// Indicates whether this index is an index created for a primary key or not
        /// </summary>
        [XmlIgnore]
        public override bool IsPrimaryKeyIndex => IsPrimaryKey;

        /// <summary>
        /// Indicates whether this index is an index created for a unique constraint or not.
        /// </summary>
        [XmlIgnore]
        public override bool IsUniqueConstraintIndex => IsUniqueConstraint;

        /// <summary>
        /// Returns an enumerator of the columns which participate in this index (any column, not simply key columns)
        /// </summary>
        [XmlIgnore]
        public override IEnumerable<SysColumn> IndexedObjectColumns => _indexColumns.Select(sic => Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, sic.ColumnID)).OfType<SysColumn>();

        /// <summary>
        /// Returns an enumerator of the columns of the parent object which participate in this index
        /// </summary>
        [XmlIgnore]
        public override IEnumerable<SysIndexColumn> IndexedColumns => _indexColumns;

        [Localizable(false)]
        internal string DescribeIndexOptions(DatabaseServerVersion serverVersion, GenerationOptions options, bool isForConstraint, bool isForSystemNamedConstraint, bool isForInlineConstraint, bool dropExisting, List<ScriptGenerationWarning> warnings, out List<string> additionalStatements)
        {
            var sqlIndexOptions = new StringBuilder(256);
            List<string> _additionalStatements = null;

            var isMemoryOptimized = ParentObject is SysTable && ((SysTable)ParentObject).IsMemoryOptimized;

            //we should try and do all the assignments on the same line since some objects might have quite complex options
            if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
            {
                sqlIndexOptions.Append("WITH (");
                var isFirstAssignment = false;

                if (!IsColumnStore && !IsMemoryOptimized && !isMemoryOptimized)
                {
                    isFirstAssignment = true;

                    if (_fillFactor != 0)
                    {
                        sqlIndexOptions.Append("FILLFACTOR = ");
                        sqlIndexOptions.Append(_fillFactor.ToString(CultureInfo.InvariantCulture));
                        sqlIndexOptions.Append(", ");
                    }

                    sqlIndexOptions.Append("PAD_INDEX = ");
                    sqlIndexOptions.Append(_isPadded ? "ON" : "OFF");
                    sqlIndexOptions.Append(", ALLOW_ROW_LOCKS = ");
                    sqlIndexOptions.Append(_allowRowLocks ? "ON" : "OFF");
                    sqlIndexOptions.Append(", ALLOW_PAGE_LOCKS = ");
                    sqlIndexOptions.Append(_allowPageLocks ? "ON" : "OFF");
                }

                if (dropExisting && !IsMemoryOptimized && !isMemoryOptimized)
                {
                    if (isFirstAssignment) sqlIndexOptions.Append(", ");
                    isFirstAssignment = true;
                    sqlIndexOptions.Append("DROP_EXISTING = ON");
                }

                if (IsMemoryOptimized)
                {
                    if (isFirstAssignment) sqlIndexOptions.Append(", ");
                    isFirstAssignment = true;
                    sqlIndexOptions.Append("BUCKET_COUNT = ");
                    sqlIndexOptions.Append(BucketCount.ToString(CultureInfo.InvariantCulture));
                }

                if (_dataCompression != DataCompression.ColumnStore && !IsMemoryOptimized && !isMemoryOptimized)
                {
                    sqlIndexOptions.Append(", IGNORE_DUP_KEY = ");
                    sqlIndexOptions.Append(_ignoreDupKey ? "ON" : "OFF");
                    sqlIndexOptions.Append(", STATISTICS_NORECOMPUTE = ");
                    sqlIndexOptions.Append(_statisticsNorecompute ? "ON" : "OFF");

                    if (_dataCompression != DataCompression.None)
                    {
                        if (VersionHelper.IsLowerThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                        {
                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, "Cannot specify data compression for SQL Server versions prior to SQL Server 2008. Index " + ObjectDesriptiveName + " will have no compression specified.", this));
                        }
                        else
                        {
                            sqlIndexOptions.Append(", DATA_COMPRESSION = ");
                            sqlIndexOptions.Append(_dataCompression.GetSql());
                        }
                    }
                    else if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                    {
                        sqlIndexOptions.Append(", DATA_COMPRESSION = NONE");
                    }

                    if (options.UseOnlineIndexBuilding && isForInlineConstraint == false)
                    {
                        var canRebuildOnline = !(ParentObject is SysView) || !_isUnique || !_isClustered;

                        //cannot build disabled indexes online
                        if (_isDisabled && _isClustered) canRebuildOnline = false;

                        if (_isClustered)
                        {
                            var containerEntry = ParentObject;

                            IEnumerable<SysColumn> columns = null;

                            if (containerEntry is SysTable)
                            {
                                columns = ((SysTable)containerEntry).Columns;
                            }
                            else if (containerEntry is SysView)
                            {
                                columns = ((SysView)containerEntry).Columns;
                            }

                            if (columns != null)
                            {
                                if (columns.Any(sc => sc.IsLobColumn))
                                {
                                    canRebuildOnline = false;
                                }
                            }
                        }
                        else
                        {
                            if (IndexedObjectColumns.Any(sc => sc.IsLobColumn))
                            {
                                canRebuildOnline = false;
                            }
                        }

                        if (_isClustered == false && _isUnique)
                        {
                            canRebuildOnline = false;
                        }

                        sqlIndexOptions.Append(canRebuildOnline ? ", ONLINE = ON" : ", ONLINE = OFF");
                    }
                    else if (isForInlineConstraint == false)
                    {
                        sqlIndexOptions.Append(", ONLINE = OFF");
                    }
                }

                sqlIndexOptions.Append(")");
            }
            else
            {
                if (_fillFactor != 0)
                {
                    if (sqlIndexOptions.Length == 0) sqlIndexOptions.Append("WITH ");

                    sqlIndexOptions.Append("FILLFACTOR = ");
                    sqlIndexOptions.Append(_fillFactor.ToString(CultureInfo.InvariantCulture));
                }

                if (isForConstraint == false)
                {
                    if (_isPadded)
                    {
                        sqlIndexOptions.Append(sqlIndexOptions.Length == 0 ? "WITH " : ", ");
                        sqlIndexOptions.Append("PAD_INDEX");
                    }

                    if (dropExisting)
                    {
                        sqlIndexOptions.Append(sqlIndexOptions.Length == 0 ? "WITH " : ", ");
                        sqlIndexOptions.Append("DROP_EXISTING");
                    }
                }

                if (isForSystemNamedConstraint == false)
                {
                    _additionalStatements = new List<string>();
                    _additionalStatements.AddRange(DescribeSupplementaryIndexOptions(_allowRowLocks, _allowPageLocks));
                }
            }

            additionalStatements = _additionalStatements;

            var retVal = sqlIndexOptions.ToString();

            if (string.Equals(retVal, "WITH ()", StringComparison.OrdinalIgnoreCase)) return string.Empty;

            return retVal;
        }
        /// <summary>
        /// Indicates whether this index is unique or not
        /// </summary>
        [XmlIgnore]
        public override bool IsUniqueIndex => _isUnique;

        /// <summary>
        /// Object ID associated with this index
        /// </summary>
		public int ObjectID
		{
			get => _objectID;
			set => _objectID = value;
		}

        /// <summary>
        /// Name of the index
        /// </summary>
        public override string Name
        {
            get => _name;
            set => _name = value;
        }

        /// <summary>
        /// index id assigned to this index
        /// </summary>
        public override int IndexId
        {
            get => _indexID;
            set => _indexID = value;
        }

        /// <summary>
        /// Indicates whether this index is a clustered index or not
        /// </summary>
		public bool IsClustered
		{
			get => _isClustered;
			set => _isClustered = value;
		}

        /// <summary>
        /// Indicates whether this index is a Column Store index or not
        /// </summary>
        public bool IsColumnStore { get; set; }

        /// <summary>
        /// Indicates whether this index is a unique index in that there may not exist more than one entry in the database with the same key
        /// </summary>
		public bool IsUnique
		{
			get => _isUnique;
			set => _isUnique = value;
		}

        /// <summary>
        /// Data space id this index is on
        /// </summary>
        public override int DataSpaceId
        {
            get => _dataSpaceID;
            set => _dataSpaceID = value;
        }

        /// <summary>
        /// Indicates whether this index should ignore a duplicate key without throwing an exception or not
        /// </summary>
		public bool IgnoreDupKey
		{
			get => _ignoreDupKey;
			set => _ignoreDupKey = value;
		}

        /// <summary>
        /// Indicates whether this index is the index assigned to the primary key or not
        /// </summary>
        public bool IsPrimaryKey
        {
            get => _isPrimaryKey;
            set => _isPrimaryKey = value;
        }

        /// <summary>
        /// Indicates whether this index is the index assigned to a unique constraint or not
        /// </summary>
        public bool IsUniqueConstraint
        {
            get => _isUniqueConstraint;
            set => _isUniqueConstraint = value;
        }

        /// <summary>
        /// Percentage value indicating how full each page of this index is filled
        /// </summary>
		public byte FillFactor
		{
			get => _fillFactor;
			set => _fillFactor = value;
		}

        /// <summary>
        /// Indicates whether padding is used on the fill factor of the index
        /// </summary>
		public bool IsPadded
		{
			get => _isPadded;
			set => _isPadded = value;
		}

        /// <summary>
        /// Indicates whether this index is currently disabled or not
        /// </summary>
		public bool IsDisabled
		{
			get => _isDisabled;
			set => _isDisabled = value;
		}

        /// <summary>
        /// Indicates whether this index is a hypothetical index or not
        /// </summary>
		public bool IsHypothetical
		{
			get => _isHypothetical;
			set => _isHypothetical = value;
		}

        /// <summary>
        /// Indicates whether this index is allowed to perform row level locking
        /// </summary>
		public bool AllowRowLocks
		{
			get => _allowRowLocks;
			set => _allowRowLocks = value;
		}

        /// <summary>
        /// Indicates whether this index is allowed to perform page level locking
        /// </summary>
		public bool AllowPageLocks
		{
			get => _allowPageLocks;
			set => _allowPageLocks = value;
		}

        /// <summary>
        /// Indicates whether this index has a filter or not
        /// </summary>
		public bool HasFilter
		{
			get => _hasFilter;
			set => _hasFilter = value;
		}

        /// <summary>
        /// When applicable, contains the text of the Boolean filter expression for the filtered index.
        /// </summary>
        public string FilterDefinition
        {
            get => _filterDefinition;
            set => _filterDefinition = value;
        }

        /// <summary>
        /// Indicates whether statistics created and/or maintained on a specific index is automatically recalculated or not
        /// </summary>
        public bool StatisticsNorecompute
        {
            get => _statisticsNorecompute;
            set => _statisticsNorecompute = value;
        }

        /// <summary>
        /// Contains the data compression state for this index
        /// </summary>
        public DataCompression DataCompression
        {
            get => _dataCompression;
            set => _dataCompression = value;
        }

        /// <summary>
        /// Indicates whether this index is a user defined index or not
        /// </summary>
        public bool IsUserIndex
        {
            get => _isUserIndex;
            set => _isUserIndex = value;
        }

        /// <summary>
        /// List of Index columns assigned to this index
        /// </summary>
        public List<SysIndexColumn> IndexColumns
        {
            get => _indexColumns;
            set => _indexColumns = value;
        }

        public bool IsMemoryOptimized { get; set; }

        public int BucketCount { get; set; }
        #endregion

        #region constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public SysIndex() : base() { }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="SourceObject">source object to use for duplication. Must not be null.</param>
        public SysIndex(SysIndex SourceObject)
            : base()
        {
            Container = SourceObject.Container;
            _objectID = SourceObject.ObjectID;
            _name = SourceObject.Name;
            _indexID = SourceObject.IndexId;
            _isClustered = SourceObject.IsClustered;
            _isUnique = SourceObject.IsUnique;
            _dataSpaceID = SourceObject.DataSpaceId;
            _ignoreDupKey = SourceObject.IgnoreDupKey;
            _isPrimaryKey = SourceObject.IsPrimaryKey;
            _isUniqueConstraint = SourceObject.IsUniqueConstraint;
            _fillFactor = SourceObject.FillFactor;
            _isPadded = SourceObject.IsPadded;
            _isDisabled = SourceObject.IsDisabled;
            _isHypothetical = SourceObject.IsHypothetical;
            _allowRowLocks = SourceObject.AllowRowLocks;
            _allowPageLocks = SourceObject.AllowPageLocks;
            _hasFilter = SourceObject.HasFilter;
            _filterDefinition = SourceObject.FilterDefinition;
            _statisticsNorecompute = SourceObject.StatisticsNorecompute;
            _dataCompression = SourceObject.DataCompression;
            _isUserIndex = SourceObject.IsUserIndex;
            IsColumnStore = SourceObject.IsColumnStore;
            IsMemoryOptimized = SourceObject.IsMemoryOptimized;
            BucketCount = SourceObject.BucketCount;
            for (var i = 0; i < SourceObject.IndexColumns.Count; i++)
            {
                _indexColumns.Add(new SysIndexColumn(SourceObject.IndexColumns[i]));
            }
        }

        private SysIndex(IDataReader DataReader)
            : base()
        {
            FromDataReader(DataReader);
        }
        #endregion

        #region public methods
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (dataReader.IsDBNull(0) == false) _objectID = dataReader.GetInt32(0);
            if (dataReader.IsDBNull(1) == false) _name = dataReader.GetString(1);
            if (dataReader.IsDBNull(2) == false) _indexID = dataReader.GetInt32(2);
            if (dataReader.IsDBNull(3) == false) _isClustered = dataReader.GetBoolean(3);
            if (dataReader.IsDBNull(4) == false) _isUnique = dataReader.GetBoolean(4);
            if (dataReader.IsDBNull(5) == false) _dataSpaceID = dataReader.GetInt32(5);
            if (dataReader.IsDBNull(6) == false) _ignoreDupKey = dataReader.GetBoolean(6);
            if (dataReader.IsDBNull(7) == false) _isPrimaryKey = dataReader.GetBoolean(7);
            if (dataReader.IsDBNull(8) == false) _isUniqueConstraint = dataReader.GetBoolean(8);
            if (dataReader.IsDBNull(9) == false) _fillFactor = dataReader.GetByte(9);
            if (dataReader.IsDBNull(10) == false) _isPadded = dataReader.GetBoolean(10);
            if (dataReader.IsDBNull(11) == false) _isDisabled = dataReader.GetBoolean(11);
            if (dataReader.IsDBNull(12) == false) _isHypothetical = dataReader.GetBoolean(12);
            if (dataReader.IsDBNull(13) == false) _allowRowLocks = dataReader.GetBoolean(13);
            if (dataReader.IsDBNull(14) == false) _allowPageLocks = dataReader.GetBoolean(14);
            if (dataReader.IsDBNull(15) == false) _hasFilter = dataReader.GetBoolean(15);
            if (dataReader.IsDBNull(16) == false) _filterDefinition = dataReader.GetString(16);
            if (dataReader.IsDBNull(23) == false) _statisticsNorecompute = dataReader.GetBoolean(23);
            if (dataReader.IsDBNull(24) == false) _dataCompression = (DataCompression)dataReader.GetByte(24);
            if (dataReader.IsDBNull(25) == false) _isUserIndex = dataReader.GetBoolean(25);
            if (dataReader.FieldCount > 26 && dataReader.IsDBNull(26) == false) IsColumnStore = dataReader.GetBoolean(26);
            if (dataReader.FieldCount > 27 && dataReader.IsDBNull(27) == false) IsMemoryOptimized = dataReader.GetBoolean(27);
            if (dataReader.FieldCount > 28 && dataReader.IsDBNull(28) == false) BucketCount = dataReader.GetInt32(28);

            var indexColumn = new SysIndexColumn();
            indexColumn.FromDataReader(dataReader);
            if (indexColumn.IsValid)
            {
                _indexColumns.Add(indexColumn);
            }

            var currentObject = dataReader.GetInt32(0);
            var currentIndex = dataReader.GetInt32(2);
            while (dataReader.Read())
            {
                if (dataReader.GetInt32(0) != currentObject || dataReader.GetInt32(2) != currentIndex) return false;
                indexColumn = new SysIndexColumn();
                indexColumn.FromDataReader(dataReader);
                if (indexColumn.IsValid)
                {
                    _indexColumns.Add(indexColumn);
                }
            }
            return true;
        }

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (entry is SysIndex == false)
            {
                differenceFields = null;
                return false;
            }

            var sysindex = entry as SysIndex;

            List<SchemaDifferenceField> retVal = null;
            var matches = true;

            #region name
            if (ComparisonHelper.CompareString(_name, sysindex._name, options.UseCaseSensitiveMatching) == false)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("Name", "name", _name, sysindex._name, FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion name

            #region IsClustered

            if (_isClustered != sysindex._isClustered)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsClustered", "is_clustered", _isClustered.ToString(), sysindex._isClustered.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion IsClustered

            #region IsUnique

            if (_isUnique != sysindex._isUnique)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsUnique", "is_unique", _isUnique.ToString(), sysindex._isUnique.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion IsUnique

            #region data_space_id
            if (options.IgnoreFileGroupAssignments == false)
            {
                var ourReferencedName = Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _dataSpaceID);
                var theirReferencedName = sysindex.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, sysindex._dataSpaceID);

                if (ComparisonHelper.CompareString(ourReferencedName, theirReferencedName, options.UseCaseSensitiveMatching) == false)
                {
                    if (retVal == null)
                    {
                        retVal = new List<SchemaDifferenceField>();
                    }

                    retVal.Add(new SchemaDifferenceField("DataSpaceID", "data_space_id", ourReferencedName, theirReferencedName, FieldDifferenceType.MainEntry));
                    matches = false;
                }
            }
            #endregion

            #region ignore_dup_key
            if (options.IgnoreKeyDuplicationIgnores == false && _ignoreDupKey != sysindex._ignoreDupKey)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IgnoreDupKey", "ignore_dup_key", _ignoreDupKey.ToString(), sysindex._ignoreDupKey.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion ignore_dup_key

            #region is_primary_key

            if (_isPrimaryKey != sysindex._isPrimaryKey)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsPrimaryKey", "is_primary_key", _isPrimaryKey.ToString(), sysindex._isPrimaryKey.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion is_primary_key

            #region is_unique_constraint

            if (_isUniqueConstraint != sysindex._isUniqueConstraint)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsUniqueConstraint", "is_unique_constraint", _isUniqueConstraint.ToString(), sysindex._isUniqueConstraint.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion is_unique_constraint

            #region fill_factor
            if (options.IgnoreFillFactor == false && _fillFactor != sysindex._fillFactor)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("FillFactor", "fill_factor", _fillFactor.ToString(), sysindex._fillFactor.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion fill_factor

            #region is_padded
            if (options.IgnoreIndexPadding == false && _isPadded != sysindex._isPadded)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsPadded", "is_padded", _isPadded.ToString(), sysindex._isPadded.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion is_padded

            #region is_disabled
            if (options.IgnoreWithNoCheck == false && _isDisabled != sysindex._isDisabled)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), sysindex._isDisabled.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion is_disabled

            #region is_hypothetical

            if (_isHypothetical != sysindex._isHypothetical)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsHypothetical", "is_hypothetical", _isHypothetical.ToString(), sysindex._isHypothetical.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }
            #endregion is_hypothetical

            #region row and page locking
            if (options.IgnorePageRowLockAllowances == false && _allowRowLocks != sysindex._allowRowLocks)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("AllowRowLocks", "allow_row_locks", _allowRowLocks.ToString(), sysindex._allowRowLocks.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            if (options.IgnorePageRowLockAllowances == false && _allowPageLocks != sysindex._allowPageLocks)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("AllowPageLocks", "allow_page_locks", _allowPageLocks.ToString(), sysindex._allowPageLocks.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            if (_hasFilter != sysindex._hasFilter)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("HasFilter", "has_filter", _hasFilter.ToString(), sysindex._hasFilter.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            if (ComparisonHelper.CompareString(_filterDefinition, sysindex._filterDefinition, options.UseCaseSensitiveMatching) == false)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("FilterDefinition", "filter_definition", _filterDefinition, sysindex._filterDefinition, FieldDifferenceType.MainEntry));
                matches = false;
            }

            #endregion

            #region index_columns
            if (_indexColumns.Count != sysindex._indexColumns.Count)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("Column Count", "Column Count", _indexColumns.Count.ToString(), sysindex._indexColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
                matches = false;
            }
            else
            {
                var ourKeyColumns = new List<SysIndexColumn>();
                var theirKeyColumns = new List<SysIndexColumn>();

                //Index Column key ordinals start at 1
                foreach (var sic in _indexColumns)
                    if (sic.KeyOrdinal > 0)
                        ourKeyColumns.Add(sic);
                foreach (var sic in sysindex._indexColumns)
                    if (sic.KeyOrdinal > 0)
                        theirKeyColumns.Add(sic);

                if (ourKeyColumns.Count != theirKeyColumns.Count)
                {
                    if (retVal == null)
                    {
                        retVal = new List<SchemaDifferenceField>();
                    }

                    retVal.Add(new SchemaDifferenceField("Key Column Count", "Key Column Count", ourKeyColumns.Count.ToString(), theirKeyColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
                    matches = false;
                }
                else
                {
                    ourKeyColumns.Sort();
                    theirKeyColumns.Sort();

                    for (var i = 0; i < ourKeyColumns.Count; i++)
                    {
                        var ourKeyColumn = ourKeyColumns[i];
                        var theirKeyColumn = theirKeyColumns[i];

                        var ourReferencedName = Container.GetColumnName(_objectID, ourKeyColumn.ColumnID);
                        var theirReferencedName = sysindex.Container.GetColumnName(sysindex._objectID, theirKeyColumn.ColumnID);

                        if (ComparisonHelper.CompareString(ourReferencedName, theirReferencedName, options.UseCaseSensitiveMatching) == false)
                        {
                            if (retVal == null)
                            {
                                retVal = new List<SchemaDifferenceField>();
                            }

                            retVal.Add(new SchemaDifferenceField("ColumnID (SubObject " + i + ")", "column_id (SubObject " + i + ")", ourReferencedName, theirReferencedName, FieldDifferenceType.SubEntry));
                            matches = false;
                        }

                        if (options.IgnoreKeyAscendency == false && ourKeyColumn.IsDescendingKey != theirKeyColumn.IsDescendingKey)
                        {
                            if (retVal == null)
                            {
                                retVal = new List<SchemaDifferenceField>();
                            }

                            retVal.Add(new SchemaDifferenceField("IsDescendingKey (SubObject " + i + ")", "is_descending_key (SubObject " + i + ")", ourKeyColumn.IsDescendingKey.ToString(), theirKeyColumn.IsDescendingKey.ToString(), FieldDifferenceType.SubEntry));
                            matches = false;
                        }
                    }
                }

                if (options.IgnorePartitioning == false)
                {
                    var ourPartitionedColumns = new List<SysIndexColumn>();
                    var theirPartitionedColumns = new List<SysIndexColumn>();
                    foreach (var sic in _indexColumns)
                        if (sic.PartitionOrdinal > 0)
                            ourPartitionedColumns.Add(sic);
                    foreach (var sic in sysindex._indexColumns)
                        if (sic.PartitionOrdinal > 0)
                            theirPartitionedColumns.Add(sic);

                    if (ourPartitionedColumns.Count != theirPartitionedColumns.Count)
                    {
                        if (retVal == null)
                        {
                            retVal = new List<SchemaDifferenceField>();
                        }

                        retVal.Add(new SchemaDifferenceField("Partition Key Column Count", "Partition Key Column Count", ourPartitionedColumns.Count.ToString(), theirPartitionedColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
                        matches = false;
                    }
                    else
                    {
                        ourPartitionedColumns.Sort();
                        theirPartitionedColumns.Sort();

                        for (var i = 0; i < ourPartitionedColumns.Count; i++)
                        {
                            var ourKeyColumn = ourPartitionedColumns[i];
                            var theirKeyColumn = theirPartitionedColumns[i];

                            if (ourKeyColumn.PartitionOrdinal != theirKeyColumn.PartitionOrdinal)
                            {
                                if (retVal == null)
                                {
                                    retVal = new List<SchemaDifferenceField>();
                                }

                                retVal.Add(new SchemaDifferenceField("PartitionOrdinal (SubObject " + i + ")", "partition_ordinal (SubObject " + i + ")", ourKeyColumn.PartitionOrdinal.ToString(), theirKeyColumn.PartitionOrdinal.ToString(), FieldDifferenceType.SubEntry));
                                matches = false;
                            }
                        }
                    }
                }

                if (options.IgnoreIndexColumnInclusion == false)
                {
                    var ourRealColumns = new List<SysColumn>();
                    var theirRealColumns = new List<SysColumn>();

                    foreach (var sic in _indexColumns)
                        if (sic.IsIncludedColumn)
                            ourRealColumns.Add(Container.GetColumn(_objectID, sic.ColumnID));
                    foreach (var sic in sysindex._indexColumns)
                        if (sic.IsIncludedColumn)
                            theirRealColumns.Add(sysindex.Container.GetColumn(sysindex._objectID, sic.ColumnID));

                    if (ourRealColumns.Count != theirRealColumns.Count)
                    {
                        if (retVal == null)
                        {
                            retVal = new List<SchemaDifferenceField>();
                        }

                        retVal.Add(new SchemaDifferenceField("Included Column Count", "Included Column Count", ourRealColumns.Count.ToString(), theirRealColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
                        matches = false;
                    }
                    else
                    {
                        ourRealColumns.Sort(_columnNameComparer);
                        theirRealColumns.Sort(_columnNameComparer);

                        for (var i = 0; i < ourRealColumns.Count; i++)
                        {
                            var ourKeyColumn = ourRealColumns[i];
                            var theirKeyColumn = theirRealColumns[i];

                            if (ComparisonHelper.CompareString(ourKeyColumn.Name, theirKeyColumn.Name, options.UseCaseSensitiveMatching) == false)
                            {
                                if (retVal == null)
                                {
                                    retVal = new List<SchemaDifferenceField>();
                                }

                                retVal.Add(new SchemaDifferenceField("IsIncludedColumn (SubObject " + i + ")", "is_included_column (SubObject " + i + ")", ourKeyColumn.Name, theirKeyColumn.Name, FieldDifferenceType.SubEntry));
                                matches = false;
                            }
                        }
                    }
                }

            }
            #endregion

            #region ColumnStore Info
            if (IsColumnStore != sysindex.IsColumnStore)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsColumnStore", "is_column_store", IsColumnStore.ToString(), sysindex.IsColumnStore.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            if (IsMemoryOptimized != sysindex.IsMemoryOptimized)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("IsMemoryOptimized", "is_memory_optimized", IsMemoryOptimized.ToString(), sysindex.IsMemoryOptimized.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            if (BucketCount != sysindex.BucketCount)
            {
                if (retVal == null)
                {
                    retVal = new List<SchemaDifferenceField>();
                }

                retVal.Add(new SchemaDifferenceField("BucketCount", "bucket_count", BucketCount.ToString(), sysindex.BucketCount.ToString(), FieldDifferenceType.MainEntry));
                matches = false;
            }

            #endregion

            #region finish

            differenceFields = retVal;
            return matches;

            #endregion
        }

        private int _columnNameComparer(SysColumn x, SysColumn y) { return (x.Name.CompareTo(y.Name)); }

        #endregion

        #region internal properties
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var locallyReferencedObjects = new List<SysEntry>();
                var so = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
                if (so != null) locallyReferencedObjects.Add(so);

                var df = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
                if (df != null) locallyReferencedObjects.Add(df);

                var columns = new List<int>();
                for (var i = 0; i < _indexColumns.Count; i++)
                {
                    if (columns.Contains(_indexColumns[i].ColumnID) == false) columns.Add(_indexColumns[i].ColumnID);
                }

                for (var i = 0; i < columns.Count; i++)
                {
                    var referencedEntry = Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, columns[i]);
                    if (referencedEntry != null) locallyReferencedObjects.Add(referencedEntry);
                }

                return locallyReferencedObjects;
            }
        }
        #endregion

        #region internal methods
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal => Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
        #endregion

        #region ObjectManagementID properties
        [XmlIgnore]
        public override int ObjectMajorId => _objectID;

        [XmlIgnore]
        public override int ObjectMinorId => _indexID;

        [XmlIgnore]
        public override string ObjectName => _name;

        [XmlIgnore]
        public override int ParentObjectMajorId => _objectID;

        [XmlIgnore]
        public override int ObjectSchemaId => 0;

        [XmlIgnore]
        public override int ObjectPrincipalId => 0;

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.Index;

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.Index;

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2000;
        #endregion

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            //indexes are always transactable
            return true;
        }

        [XmlIgnore]
        public override bool RequiresDependencyChecking => false;

        [XmlIgnore]
        public override string RepresentativeNoun => "Index";

        [XmlIgnore]
        public override string RepresentativePlural => "Indexes";

        [XmlIgnore]
        public override Image Icon => Resources.SysIndex;

        [XmlIgnore]
        public override bool IsComparable => !_isPrimaryKey && !_isUniqueConstraint && _isUserIndex && _indexID > 0;

        [XmlIgnore]
        public override bool HasOwner => false;

        [XmlIgnore]
        public override bool IsSchemaScoped => false;

        [Localizable(false)]
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            return Script(generationType, options, serverVersion, false);
        }

        [Localizable(false)]
        public ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation)
        {
            if (options == null) throw new ArgumentException(@"Options must be a valid GenerationOptions structure", nameof(options));
            var sb = new StringBuilder(256);
            var warnings = new List<ScriptGenerationWarning>(0);
            var toExecute = new List<string>();
            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    toExecute.Add(DropScript(serverVersion));
                    break;
                case ScriptGenerationType.Alter:
                    if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                    {
                        var parent = ParentObject;
                        if (parent != null)
                        {
                            sb.Append("ALTER INDEX ");
                            sb.AppendLine(_name.DelimitSqlIdentifier());
                            sb.Append("ON ");
                            sb.Append(parent.ObjectQualifiedName);
                            sb.Append(_isDisabled ? " DISABLE;" : " REBUILD;");

                            toExecute.Add(sb.ToString());
                        }
                    }
                    else
                    {
                        warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysIndex_Indexes_cannot_be_disabled_on_SQL_Server_versions_prior_to_2005__Index__0__will_be_created_in_an_enabled_state_, ObjectDesriptiveName), this));
                    }
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:

                    var parent1 = ParentObject;
                    var memOptimized = (parent1 as SysTable);
                    var isMemoryOptimized = (memOptimized != null && memOptimized.IsMemoryOptimized);
                    if (!forInlineTableCreation && (IsMemoryOptimized || isMemoryOptimized))
                    {
                        toExecute.Add("-- Indexes for memory optimized objects are created in-line");
                    }
                    else if (parent1 != null)
                    {
                        if (forInlineTableCreation == false)
                        {
                            sb.Append("CREATE ");

                            if (_isUnique)
                            {
                                sb.Append("UNIQUE ");
                            }

                            sb.Append(_isClustered ? "CLUSTERED " : "NONCLUSTERED ");
                            if (IsColumnStore)
                            {
                                sb.Append("COLUMNSTORE ");
                            }
                        }

                        sb.Append("INDEX ");
                        sb.AppendLine(_name.DelimitSqlIdentifier());
                        if (forInlineTableCreation)
                        {
                            if (IsMemoryOptimized)
                            {
                                sb.AppendLine("NONCLUSTERED HASH");
                            }
                            else
                            {
                                if (_isUnique)
                                {
                                    sb.Append("UNIQUE ");
                                }
                                sb.Append(_isClustered ? "CLUSTERED" : "NONCLUSTERED");
                                if (IsColumnStore)
                                {
                                    sb.Append(" COLUMNSTORE");
                                }
                                sb.AppendLine();
                            }
                        }
                        else
                        {
                            sb.Append("ON ");
                            sb.Append(parent1.ObjectQualifiedName);
                        }

                        var ourColumns = new StringBuilder(1024);
                        var ourIncludedColumns = new StringBuilder(1024);
                        var hasIncludedColumns = false;
                        SysIndexColumn onPartitionColumn = null;
                        List<string> additionalStatements;
                        if ((IsClustered && IsColumnStore) == false)
                        {
                            _indexColumns.Sort();
                            foreach (var sic in _indexColumns)
                            {
                                if (sic.IsIncludedColumn && IsColumnStore == false)
                                {
                                    hasIncludedColumns = true;

                                    if (ourIncludedColumns.Length == 0)
                                    {
                                        ourIncludedColumns.AppendLine("INCLUDE (");
                                        ourIncludedColumns.Append("  ");
                                    }
                                    else ourIncludedColumns.Append(", ");

                                    ourIncludedColumns.Append(Container.GetColumnName(_objectID, sic.ColumnID).DelimitSqlIdentifier());
                                }
                                else if (sic.KeyOrdinal > 0 || IsColumnStore)
                                {
                                    ourColumns.Append(ourColumns.Length > 0 ? ", " : "  ");
                                    ourColumns.Append(Container.GetColumnName(_objectID, sic.ColumnID).DelimitSqlIdentifier());
                                    //COLUMNSTORE and COLUMNSTORE_ARCHIVE indexes do not support sort ordering of the columns, so we should not apply it.
                                    if (IsColumnStore == false && IsMemoryOptimized == false)
                                    {
                                        ourColumns.Append(sic.IsDescendingKey ? " DESC" : " ASC");
                                    }
                                }

                                if (sic.PartitionOrdinal > 0)
                                {
                                    onPartitionColumn = sic;
                                }
                            }

                            if (ourIncludedColumns.Length > 0)
                            {
                                ourIncludedColumns.AppendLine(string.Empty);
                                ourIncludedColumns.Append(")");
                            }

                            sb.AppendLine("(");
                            sb.AppendLine(ourColumns.ToString());
                            sb.AppendLine(")");

                            if (hasIncludedColumns)
                            {
                                if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                                {
                                    sb.AppendLine(ourIncludedColumns.ToString());
                                }
                                else
                                {
                                    warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysIndex_INCLUDED_columns_cannot_be_specified_for_versions_of_SQL_Server_prior_to_2005__INCLUDE_clause_for_index__0__will_not_be_generated_, ObjectDesriptiveName), this));
                                }
                            }
                        }

                        if (_hasFilter && string.IsNullOrEmpty(_filterDefinition) == false)
                        {
                            if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2008))
                            {
                                sb.Append("WHERE ");
                                sb.AppendLine(_filterDefinition);
                            }
                            else
                            {
                                warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysIndex_WHERE_clause_cannot_be_specified_for_versions_of_SQL_Server_prior_to_2008__WHERE_clause_for_index__0__will_not_be_generated_, ObjectDesriptiveName), this));
                            }
                        }

                        //additional object for the suppplemental statements
                        sb.Append(DescribeIndexOptions(serverVersion, options, false, false, false, false, warnings, out additionalStatements));

                        if (options.IsAzureTarget == false)
                        {
                            var dependantDataSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
                            if (dependantDataSpace is SysPartitionScheme)
                            {
                                if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                                {
                                    if (onPartitionColumn != null)
                                    {
                                        sb.AppendLine().Append("ON ");
                                        sb.Append(dependantDataSpace.ObjectName.DelimitSqlIdentifier());
                                        sb.Append(" (");
                                        sb.Append(Container.GetColumnName(_objectID, onPartitionColumn.ColumnID).DelimitSqlIdentifier());
                                        sb.AppendLine(")");
                                    }
                                }
                                else
                                {
                                    warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Strings.SysIndex_Indexes___index_supported_constraints_cannot_be_placed_on_a_partition_scheme_in_SQL_Server_versions_prior_to_2005__Index__0__will_be_created_on_the_default_filegroup_, ObjectDesriptiveName), this));
                                }
                            }
                            else if(dependantDataSpace != null)
                            {
                                sb.AppendLine().Append("ON ");
                                sb.Append(dependantDataSpace.ObjectName.DelimitSqlIdentifier());
                            }
                        }

                        if (forInlineTableCreation == false) sb.Append(";");
                        toExecute.Add(sb.ToString());

                        if (additionalStatements != null)
                        {
                            toExecute.AddRange(additionalStatements);
                        }

                        if (_isDisabled)
                        {
                            if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005))
                            {
                                sb.Length = 0;

                                sb.Append("ALTER INDEX ");
                                sb.AppendLine(_name.DelimitSqlIdentifier());
                                sb.Append("ON ");
                                sb.Append(parent1.ObjectQualifiedName);
                                sb.Append(" DISABLE;");
                                toExecute.Add(sb.ToString());
                            }
                            else
                            {
                                warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysIndex_Indexes_cannot_be_disabled_on_SQL_Server_versions_prior_to_2005__Index__0__will_be_created_in_an_enabled_state_, ObjectDesriptiveName), this));
                            }
                        }
                    }
                    break;
                default:
                    break;
            }

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    return new ScriptStorage(toExecute, warnings, this, serverVersion, generationType);
                default:
                    var pObject = ParentObject;
                    var ansiNulls = true;
                    var quotedIdentifiers = true;

                    if (pObject is SysTable) ansiNulls = ((SysTable)pObject).UsesAnsiNulls;
                    else if (pObject is SysView)
                    {
                        ansiNulls = ((SysView)pObject).UsesAnsiNulls;
                        quotedIdentifiers = ((SysView)pObject).UsesQuotedIdentifier;
                    }

                    return new ScriptStorage(toExecute, warnings, this, serverVersion, generationType, quotedIdentifiers, ansiNulls);
            }
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            var sb = new StringBuilder(128);

            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                sb.Append("SELECT * FROM [sysindexes] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(_name.EscapeSqlQuotes());
                sb.Append("'");
                sb.Append(" AND ");
                sb.Append("[id] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
                sb.Append("')");
                
                
            }
            else
            {
                sb.Append("SELECT * FROM [sys].[indexes] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(_name.EscapeSqlQuotes());
                sb.Append("'");
                sb.Append(" AND ");
                sb.Append("[object_id] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
                sb.Append("')");
            }
            return sb.ToString();
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel => IsColumnStore ? IsClustered ? DatabaseServerVersion.SqlServer2014 : DatabaseServerVersion.SqlServer2012 : _hasFilter ? DatabaseServerVersion.SqlServer2008 : DatabaseServerVersion.SqlServer2000;
    }
}
