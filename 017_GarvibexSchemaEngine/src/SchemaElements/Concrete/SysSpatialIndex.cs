using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Text;
using System.Data;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using System.ComponentModel;
using System.Xml.Serialization;

using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;

using SchemaControlResources = Garvibex.SchemaEngine.Properties.Resources;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysSpatialIndex : SysIndexObject
    {
        #region Private member variables
        private int _objectID;
        private string _name = string.Empty;
        private int _indexID;
        private byte _type;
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
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType _spatialIndexType;
        private string _tessellationScheme = string.Empty;
        private bool _hasFilter;
        private string _filterDefinition = string.Empty;
        private int _columnID;
        private double _boundingBoxXmin;
        private double _boundingBoxYmin;
        private double _boundingBoxXmax;
        private double _boundingBoxYmax;
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity _level1Grid;
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity _level2Grid;
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity _level3Grid;
        private Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity _level4Grid;
        private int _cellsPerObject;

        #endregion

        #region Public XmlIgnores
        
        [XmlIgnore]
        public override IEnumerable<SysIndexColumn> IndexedColumns
        {
            get
            {
                yield return new SysIndexColumn() { ColumnID = this._columnID, IndexColumnID = 1, IsDescendingKey = false, IsIncludedColumn = false, KeyOrdinal = 0, PartitionOrdinal = 0 };
            }
        }
        
        [XmlIgnore]
        public override System.Collections.Generic.IEnumerable<SysColumn> IndexedObjectColumns
        {
            get
            {
                SysColumn column = this.Container.GetMinorIdObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, this._objectID, this._columnID) as SysColumn;
                if (column != null)
                {
                    yield return column;
                }
            }
        }
        
        [XmlIgnore]
        public override bool IsPrimaryKeyIndex
        {
            get
            {
                return false;
            }
        }
        
        [XmlIgnore]
        public override bool IsUniqueConstraintIndex
        {
            get
            {
                return false;
            }
        }
        
        [XmlIgnore]
        public override bool IsUniqueIndex
        {
            get
            {
                return false;
            }
        }
        
        
        #endregion

        #region Public Properties

        public int ObjectID
        {
            get { return _objectID; }
            set { _objectID = value; }
        }
        
        
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        

        public override int IndexId
        {
            get { return _indexID; }
            set { _indexID = value; }
        }
        

        public byte Type
        {
            get { return _type; }
            set { _type = value; }
        }
        

        public bool IsUnique
        {
            get { return _isUnique; }
            set { _isUnique = value; }
        }
        

        public override int DataSpaceId
        {
            get { return _dataSpaceID; }
            set { _dataSpaceID = value; }
        }
        

        public bool IgnoreDupKey
        {
            get { return _ignoreDupKey; }
            set { _ignoreDupKey = value; }
        }
        

        public bool IsPrimaryKey
        {
            get { return _isPrimaryKey; }
            set { _isPrimaryKey = value; }
        }
        

        public bool IsUniqueConstraint
        {
            get { return _isUniqueConstraint; }
            set { _isUniqueConstraint = value; }
        }
        

        public byte FillFactor
        {
            get { return _fillFactor; }
            set { _fillFactor = value; }
        }
        

        public bool IsPadded
        {
            get { return _isPadded; }
            set { _isPadded = value; }
        }
        

        public bool IsDisabled
        {
            get { return _isDisabled; }
            set { _isDisabled = value; }
        }
        

        public bool IsHypothetical
        {
            get { return _isHypothetical; }
            set { _isHypothetical = value; }
        }
        

        public bool AllowRowLocks
        {
            get { return _allowRowLocks; }
            set { _allowRowLocks = value; }
        }
        

        public bool AllowPageLocks
        {
            get { return _allowPageLocks; }
            set { _allowPageLocks = value; }
        }
        

        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType SpatialIndexType
        {
            get { return _spatialIndexType; }
            set { _spatialIndexType = value; }
        }
        

        public string TessellationScheme
        {
            get { return _tessellationScheme; }
            set { _tessellationScheme = value; }
        }
        

        public bool HasFilter
        {
            get { return _hasFilter; }
            set { _hasFilter = value; }
        }
        

        public string FilterDefinition
        {
            get { return _filterDefinition; }
            set { _filterDefinition = value; }
        }
        

        public int ColumnID
        {
            get { return _columnID; }
            set { _columnID = value; }
        }
        

        public double BoundingBoxXmin
        {
            get { return _boundingBoxXmin; }
            set { _boundingBoxXmin = value; }
        }
        

        public double BoundingBoxYmin
        {
            get { return _boundingBoxYmin; }
            set { _boundingBoxYmin = value; }
        }
        

        public double BoundingBoxXmax
        {
            get { return _boundingBoxXmax; }
            set { _boundingBoxXmax = value; }
        }
        

        public double BoundingBoxYmax
        {
            get { return _boundingBoxYmax; }
            set { _boundingBoxYmax = value; }
        }
        

        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity Level1Grid
        {
            get { return _level1Grid; }
            set { _level1Grid = value; }
        }
        

        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity Level2Grid
        {
            get { return _level2Grid; }
            set { _level2Grid = value; }
        }
        

        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity Level3Grid
        {
            get { return _level3Grid; }
            set { _level3Grid = value; }
        }
        

        public Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity Level4Grid
        {
            get { return _level4Grid; }
            set { _level4Grid = value; }
        }
        

        public int CellsPerObject
        {
            get { return _cellsPerObject; }
            set { _cellsPerObject = value; }
        }
        

        #endregion

        #region Constructors

        public SysSpatialIndex() { }

        public SysSpatialIndex(SysSpatialIndex SourceObject)
        {
            this.Container = SourceObject.Container;

            this._objectID = SourceObject.ObjectID;
            this._name = SourceObject.Name;
            this._indexID = SourceObject.IndexId;
            this._type = SourceObject.Type;
            this._isUnique = SourceObject.IsUnique;
            this._dataSpaceID = SourceObject.DataSpaceId;
            this._ignoreDupKey = SourceObject.IgnoreDupKey;
            this._isPrimaryKey = SourceObject.IsPrimaryKey;
            this._isUniqueConstraint = SourceObject.IsUniqueConstraint;
            this._fillFactor = SourceObject.FillFactor;
            this._isPadded = SourceObject.IsPadded;
            this._isDisabled = SourceObject.IsDisabled;
            this._isHypothetical = SourceObject.IsHypothetical;
            this._allowRowLocks = SourceObject.AllowRowLocks;
            this._allowPageLocks = SourceObject.AllowPageLocks;
            this._spatialIndexType = SourceObject.SpatialIndexType;
            this._tessellationScheme = SourceObject.TessellationScheme;
            this._hasFilter = SourceObject.HasFilter;
            this._filterDefinition = SourceObject.FilterDefinition;
            this._columnID = SourceObject.ColumnID;
            this._boundingBoxXmin = SourceObject.BoundingBoxXmin;
            this._boundingBoxYmin = SourceObject.BoundingBoxYmin;
            this._boundingBoxXmax = SourceObject.BoundingBoxXmax;
            this._boundingBoxYmax = SourceObject.BoundingBoxYmax;
            this._level1Grid = SourceObject.Level1Grid;
            this._level2Grid = SourceObject.Level2Grid;
            this._level3Grid = SourceObject.Level3Grid;
            this._level4Grid = SourceObject.Level4Grid;
            this._cellsPerObject = SourceObject.CellsPerObject;
        }

        private SysSpatialIndex(IDataReader DataReader) 
        {
            FromDataReader(DataReader);
        }

        #endregion

        #region IdentifierMixin

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) { _objectID = dataReader.GetInt32(0); }
			if (!dataReader.IsDBNull(1)) { _name = dataReader.GetString(1); }
			if (!dataReader.IsDBNull(2)) { _indexID = dataReader.GetInt32(2); }
			if (!dataReader.IsDBNull(3)) { _type = dataReader.GetByte(3); }
			if (!dataReader.IsDBNull(4)) { _isUnique = dataReader.GetBoolean(4); }
			if (!dataReader.IsDBNull(5)) { _dataSpaceID = dataReader.GetInt32(5); }
			if (!dataReader.IsDBNull(6)) { _ignoreDupKey = dataReader.GetBoolean(6); }
			if (!dataReader.IsDBNull(7)) { _isPrimaryKey = dataReader.GetBoolean(7); }
			if (!dataReader.IsDBNull(8)) { _isUniqueConstraint = dataReader.GetBoolean(8); }
			if (!dataReader.IsDBNull(9)) { _fillFactor = dataReader.GetByte(9); }
			if (!dataReader.IsDBNull(10)) { _isPadded = dataReader.GetBoolean(10); }
			if (!dataReader.IsDBNull(11)) { _isDisabled = dataReader.GetBoolean(11); }
			if (!dataReader.IsDBNull(12)) { _isHypothetical = dataReader.GetBoolean(12); }
			if (!dataReader.IsDBNull(13)) { _allowRowLocks = dataReader.GetBoolean(13); }
			if (!dataReader.IsDBNull(14)) { _allowPageLocks = dataReader.GetBoolean(14); }
			if (!dataReader.IsDBNull(15)) { _spatialIndexType = (Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType)dataReader.GetInt32(15); }
			if (!dataReader.IsDBNull(16)) { _tessellationScheme = dataReader.GetString(16); }
			if (!dataReader.IsDBNull(17)) { _hasFilter = dataReader.GetBoolean(17); }
			if (!dataReader.IsDBNull(18)) { _filterDefinition = dataReader.GetString(18); }
			if (!dataReader.IsDBNull(19)) { _columnID = dataReader.GetInt32(19); }
			if (!dataReader.IsDBNull(20)) { _boundingBoxXmin = dataReader.GetDouble(20); }
			if (!dataReader.IsDBNull(21)) { _boundingBoxYmin = dataReader.GetDouble(21); }
			if (!dataReader.IsDBNull(22)) { _boundingBoxXmax = dataReader.GetDouble(22); }
			if (!dataReader.IsDBNull(23)) { _boundingBoxYmax = dataReader.GetDouble(23); }
			if (!dataReader.IsDBNull(24)) { _level1Grid = (Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity)dataReader.GetInt16(24); }
			if (!dataReader.IsDBNull(25)) { _level2Grid = (Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity)dataReader.GetInt16(25); }
			if (!dataReader.IsDBNull(26)) { _level3Grid = (Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity)dataReader.GetInt16(26); }
			if (!dataReader.IsDBNull(27)) { _level4Grid = (Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity)dataReader.GetInt16(27); }
			if (!dataReader.IsDBNull(28)) { _cellsPerObject = dataReader.GetInt32(28); }
			return !dataReader.Read();
		}

        #endregion

        #region internal comparers

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysSpatialIndex))
            {
                differenceFields = null;
                return false;
            }

            SysSpatialIndex otherObject = entry as SysSpatialIndex;
            List<SchemaDifferenceField> diffFields = null;
            bool returnFlag = true;

            if (!ComparisonHelper.CompareString(this._name, otherObject._name, options.UseCaseSensitiveMatching))
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Name", "name", _name, otherObject._name, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._type != otherObject._type)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Type", "type", _type.ToString(), otherObject._type.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._isUnique != otherObject._isUnique)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsUnique", "is_unique", _isUnique.ToString(), otherObject._isUnique.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnoreFileGroupAssignments)
            {
                string ordinalNumberValue = this.Container.GetClassedObjectName(Enumerations.DatabaseObjectClass.DataSpace, _dataSpaceID);
                string otherOrdinalNumberValue = otherObject.Container.GetClassedObjectName(Enumerations.DatabaseObjectClass.DataSpace, otherObject._dataSpaceID);
                if (!ComparisonHelper.CompareString(ordinalNumberValue, otherOrdinalNumberValue, options.UseCaseSensitiveMatching))
                {
                    if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                    diffFields.Add(new SchemaDifferenceField("DataSpaceID", "data_space_id", ordinalNumberValue, otherOrdinalNumberValue, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                    returnFlag = false;
                }
            }
            if (!options.IgnoreKeyDuplicationIgnores && this._ignoreDupKey != otherObject._ignoreDupKey)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IgnoreDupKey", "ignore_dup_key", _ignoreDupKey.ToString(), otherObject._ignoreDupKey.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._isPrimaryKey != otherObject._isPrimaryKey)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsPrimaryKey", "is_primary_key", _isPrimaryKey.ToString(), otherObject._isPrimaryKey.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._isUniqueConstraint != otherObject._isUniqueConstraint)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsUniqueConstraint", "is_unique_constraint", _isUniqueConstraint.ToString(), otherObject._isUniqueConstraint.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnoreFillFactor && this._fillFactor != otherObject._fillFactor)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("FillFactor", "fill_factor", _fillFactor.ToString(), otherObject._fillFactor.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnoreIndexPadding && this._isPadded != otherObject._isPadded)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsPadded", "is_padded", _isPadded.ToString(), otherObject._isPadded.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnoreWithNoCheck && this._isDisabled != otherObject._isDisabled)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), otherObject._isDisabled.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._isHypothetical != otherObject._isHypothetical)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("IsHypothetical", "is_hypothetical", _isHypothetical.ToString(), otherObject._isHypothetical.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnorePageRowLockAllowances && this._allowRowLocks != otherObject._allowRowLocks)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("AllowRowLocks", "allow_row_locks", _allowRowLocks.ToString(), otherObject._allowRowLocks.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!options.IgnorePageRowLockAllowances && this._allowPageLocks != otherObject._allowPageLocks)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("AllowPageLocks", "allow_page_locks", _allowPageLocks.ToString(), otherObject._allowPageLocks.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._spatialIndexType != otherObject._spatialIndexType)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("SpatialIndexType", "spatial_index_type", _spatialIndexType.ToString(), otherObject._spatialIndexType.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!ComparisonHelper.CompareString(this._tessellationScheme, otherObject._tessellationScheme, options.UseCaseSensitiveMatching))
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("TessellationScheme", "tessellation_scheme", _tessellationScheme, otherObject._tessellationScheme, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._hasFilter != otherObject._hasFilter)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("HasFilter", "has_filter", _hasFilter.ToString(), otherObject._hasFilter.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (!ComparisonHelper.CompareString(this._filterDefinition, otherObject._filterDefinition, options.UseCaseSensitiveMatching))
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("FilterDefinition", "filter_definition", _filterDefinition, otherObject._filterDefinition, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            string columnName = this.Container.GetColumnName(this._objectID, this._columnID);
            string otherColumnName = otherObject.Container.GetColumnName(otherObject._objectID, otherObject._columnID);
            if (!ComparisonHelper.CompareString(columnName, otherColumnName, options.UseCaseSensitiveMatching))
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("ColumnID", "column_id", columnName, otherColumnName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._boundingBoxXmin != otherObject._boundingBoxXmin)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("BoundingBoxXmin", "bounding_box_xmin", _boundingBoxXmin.ToString(), otherObject._boundingBoxXmin.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._boundingBoxYmin != otherObject._boundingBoxYmin)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("BoundingBoxYmin", "bounding_box_ymin", _boundingBoxYmin.ToString(), otherObject._boundingBoxYmin.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._boundingBoxXmax != otherObject._boundingBoxXmax)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("BoundingBoxXmax", "bounding_box_xmax", _boundingBoxXmax.ToString(), otherObject._boundingBoxXmax.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._boundingBoxYmax != otherObject._boundingBoxYmax)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("BoundingBoxYmax", "bounding_box_ymax", _boundingBoxYmax.ToString(), otherObject._boundingBoxYmax.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._level1Grid != otherObject._level1Grid)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Level1Grid", "level_1_grid", _level1Grid.ToString(), otherObject._level1Grid.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._level2Grid != otherObject._level2Grid)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Level2Grid", "level_2_grid", _level2Grid.ToString(), otherObject._level2Grid.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._level3Grid != otherObject._level3Grid)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Level3Grid", "level_3_grid", _level3Grid.ToString(), otherObject._level3Grid.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._level4Grid != otherObject._level4Grid)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("Level4Grid", "level_4_grid", _level4Grid.ToString(), otherObject._level4Grid.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            if (this._cellsPerObject != otherObject._cellsPerObject)
            {
                if (diffFields == null) { diffFields = new List<SchemaDifferenceField>(); }
                diffFields.Add(new SchemaDifferenceField("CellsPerObject", "cells_per_object", _cellsPerObject.ToString(), otherObject._cellsPerObject.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                returnFlag = false;
            }
            differenceFields = diffFields;
            return returnFlag; 
        }
        #endregion

        #region SchemaEntry Implementations

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> objects = new List<SysEntry>();

                // Column reference
                SysEntry column = _columnID != 0 ? this.Container.GetMinorIdObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID) : this.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID);
                if (column != null) { objects.Add(column); }

                // Table reference
                SysEntry table = this.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID);
                if (table != null) { objects.Add(table); }

                //Filegroup reference
                SysEntry dataSpace = this.Container.GetClassedObject(Enumerations.DatabaseObjectClass.DataSpace, _dataSpaceID);
                if (dataSpace != null) { objects.Add(dataSpace); }

                //Primary key or unique constraint Constraint references
                if (table is Interfaces.IConstrainableObject)
                {
                    foreach (SysConstraint constraint in (table as Interfaces.IConstrainableObject).Constraints)
                    {
                        if (constraint is SchemaElements.Concrete.SysUniqueConstraint
                            || constraint is SchemaElements.Concrete.SysPrimaryKeyConstraint)
                        {
                            objects.Add(constraint);
                        }
                    }
                }

                return objects;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                if (_columnID == 0)
                    return this.Container.GetClassedObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID);
                else
                    return this.Container.GetMinorIdObject(Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID);
            }
        }

        [XmlIgnore]
        public override int ObjectMajorId
        {
            get { return this._objectID; }
        }

        [XmlIgnore]
        public override int ObjectMinorId
        {
            get { return this._indexID; }
        }

        [XmlIgnore]
        public override string ObjectName
        {
            get { return this._name; }
        }

        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get { return this._objectID; }
        }

        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override Enumerations.DatabaseObjectClass ObjectClass
        {
            get { return Enumerations.DatabaseObjectClass.Index; }
        }

        [XmlIgnore]
        public override Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get { return Enumerations.DatabaseObjectSubClass.SpatialIndex; }
        }

        [XmlIgnore]
        public override Enumerations.DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return Enumerations.DatabaseServerVersion.SqlServer2008; }
        }

        public override bool IsTransactable(Enumerations.DatabaseServerVersion serverVersion)
        {
            return true;
        }

        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return "Spatial Index"; }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return "Spatial Indexes"; }
        }

        [XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return (System.Drawing.Image)SchemaControlResources.SysSpatialIndex; }
        }

        [XmlIgnore]
        public override bool IsComparable
        {
            get { return true; }
        }

        [XmlIgnore]
        public override bool HasOwner
        {
            get { return false; }
        }

        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }

        [Localizable(false)]
        public override Generation.ScriptStorage Script(Enumerations.ScriptGenerationType generationType, GenerationOptions options, Enumerations.DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new System.ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder strSql = new StringBuilder(256);                          //script being built
            List<string> batches = new List<string>();                              //string array to store script batches
            List<Generation.ScriptGenerationWarning> warnings = new List<Generation.ScriptGenerationWarning>(0);   //array to store script warnings

            switch (generationType)
            {
                case Enumerations.ScriptGenerationType.Drop:
                case Enumerations.ScriptGenerationType.DropPostCreate:
                    strSql.Append(DropScript(serverVersion));
                    batches.Add(strSql.ToString());
                    break;
                
                case Enumerations.ScriptGenerationType.Alter:
                    SysEntry parentObject = ParentObject;
                    SysEntry referencedObject = (parentObject != null) ? parentObject.ParentObject : null;
                    if (referencedObject != null)
                    {
                        strSql.Append("ALTER INDEX ");
                        strSql.AppendLine(this._name.DelimitSqlIdentifier());
                        strSql.Append("ON ");
                        strSql.Append(referencedObject.ObjectQualifiedName);
                        strSql.Append(this._isDisabled ? " DISABLE;" : " REBUILD;");

                        batches.Add(strSql.ToString());
                    }
                    break;

                case Enumerations.ScriptGenerationType.Create:
                case Enumerations.ScriptGenerationType.CreatePostRestore:
                    //start with the base create statement
                    strSql.Append("CREATE SPATIAL INDEX ");
                    strSql.AppendLine(this._name.DelimitSqlIdentifier());

                    SysEntry coreParent = ParentObject;
                    SysEntry referenceParent = (coreParent != null) ? coreParent.ParentObject : null;

                    if (referenceParent != null)
                    {
                        //append the table name
                        strSql.Append("ON ");
                        strSql.Append(referenceParent.ObjectQualifiedName);

                        //append the open paren
                        strSql.Append(" (");

                        //append the column name(s)
                        strSql.Append(coreParent.ObjectName.DelimitSqlIdentifier());
                        strSql.AppendLine(")");

                        //append the mode (GEOMETRY_GRID or GEOGRAPHY_GRID)
                        switch (this._spatialIndexType)
                        {
                            case Enumerations.SchemaElements.SpatialIndexCoordinateType.Geometry:
                                strSql.AppendLine("USING GEOMETRY_GRID");
                                strSql.AppendLine("WITH (");
                                strSql.AppendLine("  BOUNDING_BOX = (");
                                strSql.Append("    XMIN = ");
                                strSql.Append(this._boundingBoxXmin.ToString(System.Globalization.CultureInfo.InvariantCulture));
                                strSql.AppendLine(",");
                                strSql.Append("    YMIN = ");
                                strSql.Append(this._boundingBoxYmin.ToString(System.Globalization.CultureInfo.InvariantCulture));
                                strSql.AppendLine(",");
                                strSql.Append("    XMAX = ");
                                strSql.Append(this._boundingBoxXmax.ToString(System.Globalization.CultureInfo.InvariantCulture));
                                strSql.AppendLine(",");
                                strSql.Append("    YMAX = ");
                                strSql.Append(this._boundingBoxYmax.ToString(System.Globalization.CultureInfo.InvariantCulture));
                                strSql.AppendLine("),");
                                break;

                            case Enumerations.SchemaElements.SpatialIndexCoordinateType.Geography:
                                strSql.AppendLine("USING GEOGRAPHY_GRID");
                                strSql.AppendLine("WITH (");
                                break;
                        }

                        strSql.AppendLine("  GRIDS = (");
                        strSql.Append("    LEVEL_1 = ");
                        strSql.Append(this._level1Grid.GetSql());
                        strSql.AppendLine(",");
                        strSql.Append("    LEVEL_2 = ");
                        strSql.Append(this._level2Grid.GetSql());
                        strSql.AppendLine(",");
                        strSql.Append("    LEVEL_3 = ");
                        strSql.Append(this._level3Grid.GetSql());
                        strSql.AppendLine(",");
                        strSql.Append("    LEVEL_4 = ");
                        strSql.Append(this._level4Grid.GetSql());
                        strSql.AppendLine("),");

                        // Cells per object is only scripted when it is positive; otherwise the server default applies.
                        if (this._cellsPerObject > 0)
                        {
                            strSql.Append("  CELLS_PER_OBJECT = ");
                            strSql.Append(this._cellsPerObject.ToString(System.Globalization.CultureInfo.InvariantCulture));
                            strSql.AppendLine(",");
                        }

                        strSql.AppendLine(this._isPadded ? "  PAD_INDEX = ON," : "  PAD_INDEX = OFF,");

                        // Only specify fill factor if it's not zero.
                        if (this._fillFactor != 0)
                        {
                            strSql.Append("  FILLFACTOR = ");
                            strSql.Append(this._fillFactor.ToString(System.Globalization.CultureInfo.InvariantCulture));
                            strSql.AppendLine(",");
                        }

                        strSql.AppendLine(this._allowPageLocks ? "  ALLOW_PAGE_LOCKS = ON," : "  ALLOW_PAGE_LOCKS = OFF,");
                        strSql.Append(this._allowRowLocks ? "  ALLOW_ROW_LOCKS = ON)" : "  ALLOW_ROW_LOCKS = OFF)");

                        //include the filegroup portion
                        if (options.IsAzureTarget != true)
                        {
                            SysEntry fileGroup = this.Container.GetClassedObject(Enumerations.DatabaseObjectClass.DataSpace, this._dataSpaceID);
                            if (fileGroup is SysFileGroup)
                            {
                                strSql.AppendLine().Append("ON ");
                                strSql.Append(fileGroup.ObjectName.DelimitSqlIdentifier());
                            }
                        }

                        //finish it off
                        strSql.Append(";");

                        //add the created script to the array
                        batches.Add(strSql.ToString());

                        if (this._isDisabled)
                        {
                            //the disable goes into a separate batch
                            strSql.Length = 0;
                            strSql.Append("ALTER INDEX ");
                            strSql.AppendLine(this._name.DelimitSqlIdentifier());
                            strSql.Append("ON ");
                            strSql.Append(referenceParent.ObjectQualifiedName);
                            strSql.Append(" DISABLE;");

                            batches.Add(strSql.ToString());
                        }
                    }
                    break;
            }

            switch (generationType)
            {
                case Enumerations.ScriptGenerationType.Drop:
                case Enumerations.ScriptGenerationType.DropPostCreate:
                    //return the script
                    return new Generation.ScriptStorage(batches, warnings, this, serverVersion, generationType);
            }

            var parentTable = this.ParentObject;

            var ansi = true;
            var quoted = true;

            if (parentTable is SchemaElements.Concrete.SysTable) ansi = (parentTable as SchemaElements.Concrete.SysTable).UsesAnsiNulls;
            else if (parentTable is SchemaElements.Concrete.SysView)
            {
                var parentView = (parentTable as SchemaElements.Concrete.SysView);
                ansi = parentView.UsesAnsiNulls;
                quoted = parentView.UsesQuotedIdentifier;
            }

            //return the script
            return new Generation.ScriptStorage(batches, warnings, this, serverVersion, generationType, quoted, ansi);
        }

        public override string GetPresenceCheckSql(Enumerations.DatabaseServerVersion serverVersion)
        {
            StringBuilder strSql = new StringBuilder(128);
            strSql.Append("SELECT * FROM [sys].[spatial_indexes] ");
            strSql.Append("WHERE ");
            strSql.Append("[name] = '");
            strSql.Append(_name.EscapeSqlQuotes());
            strSql.Append("'");
            strSql.Append(" AND ");
            strSql.Append("[object_id] = OBJECT_ID('");
            strSql.Append(this.Container.GetQualifiedObjectName(this._objectID).EscapeSqlQuotes());
            strSql.Append("')");
            return strSql.ToString();
        }

        [XmlIgnore]
        public override Enumerations.DatabaseServerVersion CompatibilityLevel
        {
            get { return Enumerations.DatabaseServerVersion.SqlServer2008; }
        }
        #endregion
    }
}
