using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Xml.Serialization;

using GarbeNix.Common;
using GarbeNix.Common.Sql;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

#pragma warning disable

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{    
	///
	/// A schema representation of a 'Xml Index'.
	///
   [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysXmlIndex : SysIndexObject
	{
	private int _objectID;
	private int _indexID;
	private bool _isUnique;
	private int _dataSpaceID;
	private bool _ignoreDupKey;
	private byte _fillFactor;
	private bool _isPadded;
	private bool _isDisabled;
	private bool _allowRowLocks;
	private bool _allowPageLocks;
	private int _usingXmlIndexID;
	private XmlIndexSecondaryType _secondaryType;
	private bool _hasFilter;
	private int _columnID;
	private string _name = string.Empty;
	private string _filterDefinition = string.Empty;
	
	/// <summary>
	///    Gets Indexed Columns.
	/// </summary>
		[XmlIgnore]
	public override IEnumerable<SysIndexColumn> IndexedColumns
	{
		get
		{
			yield return new SysIndexColumn
			{
				ColumnID = _columnID,
				IndexColumnID = 1,
				IsDescendingKey = false,
				IsIncludedColumn = false,
				KeyOrdinal = 0,
				PartitionOrdinal = 0
			};
		}
	}

	/// <summary>
	///    Gets Indexed Columns.
	/// </summary>
		[XmlIgnore]
	public override IEnumerable<SysColumn> IndexedObjectColumns
	{
		get
		{
			SysColumn column = this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID) as SysColumn;
			if (column != null)
			{
				yield return column;
			}

			yield break;
		}
	}

	/// <summary>
	///    Gets IsPrimaryKeyIndex.
	/// </summary>
		[XmlIgnore]
	public override bool IsPrimaryKeyIndex
	{
		get
		{
			return false;
		}
	}

	/// <summary>
	///    Gets IsUniqueConstraintIndex.
	/// </summary>
		[XmlIgnore]
	public override bool IsUniqueConstraintIndex
	{
		get
		{
			return false;
		}
	}

	/// <summary>
	///    Gets IsUniqueIndex.
	/// </summary>
		[XmlIgnore]
	public override bool IsUniqueIndex
	{
		get
		{
			return false;
		}
	}

	#region Object Properties

	/// <summary>
	/// Gets or sets Object ID.
	/// </summary>
	public int	ObjectID
	{
		get { return _objectID; }
		set { _objectID = value; }
	}

	/// <summary>
	/// Gets or sets Name.
	/// </summary>
	public override string 	Name
	{
		get { return _name; }
		set { _name = value; }
	}

	/// <summary>
	/// Gets or sets Index ID.
	/// </summary>
	public override int 	IndexId
	{
		get { return _indexID; }
		set { _indexID = value; }
	}

	/// <summary>
	/// Gets or sets Is Unique.
	/// </summary>
	public bool 	IsUnique
	{
		get { return _isUnique; }
		set { _isUnique = value; }
	}

	/// <summary>
	/// Gets or sets Data Space ID.
	/// </summary>
	public override int 	DataSpaceId
	{
		get { return _dataSpaceID; }
		set { _dataSpaceID = value; }
	}

	/// <summary>
	/// Gets or sets Ignore Dup Key.
	/// </summary>
	public bool 	IgnoreDupKey
	{
		get { return _ignoreDupKey; }
		set { _ignoreDupKey = value; }
	}

	/// <summary>
	/// Gets or sets Fill Factor.
	/// </summary>
	public byte 	FillFactor
	{
		get { return _fillFactor; }
		set { _fillFactor = value; }
	}

	/// <summary>
	/// Gets or sets Is Padded.
	/// </summary>
	public bool 	IsPadded
	{
		get { return _isPadded; }
		set { _isPadded = value; }
	}

	/// <summary>
	/// Gets or sets Is Disabled.
	/// </summary>
	public bool 	IsDisabled
	{
		get { return _isDisabled; }
		set { _isDisabled = value; }
	}

	/// <summary>
	/// Gets or sets Allow Row Locks.
	/// </summary>
	public bool 	AllowRowLocks
	{
		get { return _allowRowLocks; }
		set { _allowRowLocks = value; }
	}

	/// <summary>
	/// Gets or sets Allow Page Locks.
	/// </summary>
	public bool 	AllowPageLocks
	{
		get { return _allowPageLocks; }
		set { _allowPageLocks = value; }
	}

	/// <summary>
	/// Gets or sets Using Xml Index ID.
	/// </summary>
	public int 	UsingXmlIndexID
	{
		get { return _usingXmlIndexID; }
		set { _usingXmlIndexID = value; }
	}

	/// <summary>
	/// Gets or sets Secondary Type.
	/// </summary>
	public XmlIndexSecondaryType 	SecondaryType
	{
		get { return _secondaryType; }
		set { _secondaryType = value; }
	}

	/// <summary>
	/// Gets or sets Has Filter.
	/// </summary>
	public bool 	HasFilter
	{
		get { return _hasFilter; }
		set { _hasFilter = value; }
	}

	/// <summary>
	/// Gets or sets Filter Definition.
	/// </summary>
	public string 	FilterDefinition
	{
		get { return _filterDefinition; }
		set { _filterDefinition = value; }
	}

	/// <summary>
	/// Gets or sets Column ID.
	/// </summary>
	public int 	ColumnID
	{
		get { return _columnID; }
		set { _columnID = value; }
	}

		#endregion
		
		/// <summary>
		/// Default SysXmlIndex constructor.
		/// </summary>
		public SysXmlIndex()
		{
		}

		/// <summary>
		/// SysXmlIndex constructor.
		/// </summary>
		public SysXmlIndex(SysXmlIndex SourceObject)
	{
		Container = SourceObject.Container;
		_objectID  = SourceObject.ObjectID;
		_name  = SourceObject.Name;
		_indexID  = SourceObject.IndexId;
		_isUnique  = SourceObject.IsUnique;
		_dataSpaceID  = SourceObject.DataSpaceId;
		_ignoreDupKey  = SourceObject.IgnoreDupKey;
		_fillFactor  = SourceObject.FillFactor;
		_isPadded  = SourceObject.IsPadded;
		_isDisabled  = SourceObject.IsDisabled;
		_allowRowLocks  = SourceObject.AllowRowLocks;
		_allowPageLocks  = SourceObject.AllowPageLocks;
		_usingXmlIndexID  = SourceObject.UsingXmlIndexID;
		_secondaryType  = SourceObject.SecondaryType;
		_hasFilter  = SourceObject.HasFilter;
		_filterDefinition  = SourceObject.FilterDefinition;
		_columnID  = SourceObject.ColumnID;
	}
	
		private SysXmlIndex(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Deserialize a datareader object of SysXmlIndex.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) 
			{
				_objectID = dataReader.GetInt32(0);
			}
			
			if (!dataReader.IsDBNull(1)) 
			{
				_name = dataReader.GetString(1);
			}
			
			if (!dataReader.IsDBNull(2)) 
			{
				_indexID = dataReader.GetInt32(2);
			}
			
			if (!dataReader.IsDBNull(3)) 
			{
				_isUnique = dataReader.GetBoolean(3);
			}
			
			if (!dataReader.IsDBNull(4)) 
			{
				_dataSpaceID = dataReader.GetInt32(4);
			}
			
			if (!dataReader.IsDBNull(5)) 
			{
				_ignoreDupKey = dataReader.GetBoolean(5);
			}
			
			if (!dataReader.IsDBNull(6)) 
			{
				_fillFactor = dataReader.GetByte(6);
			}
			
			if (!dataReader.IsDBNull(7)) 
			{
				_isPadded = dataReader.GetBoolean(7);
			}
			
			if (!dataReader.IsDBNull(8)) 
			{
				_isDisabled = dataReader.GetBoolean(8);
			}
			
			if (!dataReader.IsDBNull(9)) 
			{
				_allowRowLocks = dataReader.GetBoolean(9);
			}
			
			if (!dataReader.IsDBNull(10)) 
			{
				_allowPageLocks = dataReader.GetBoolean(10);
			}
			
			if (!dataReader.IsDBNull(11)) 
			{
				_usingXmlIndexID = dataReader.GetInt32(11);
			}
			
			if (!dataReader.IsDBNull(12)) 
			{
				_secondaryType = (XmlIndexSecondaryType)dataReader.GetByte(12);
			}
			
			if (!dataReader.IsDBNull(13)) 
			{
				_hasFilter = dataReader.GetBoolean(13);
			}
			
			if (!dataReader.IsDBNull(14)) 
			{
				_filterDefinition = dataReader.GetString(14);
			}
			
			if (!dataReader.IsDBNull(15)) 
			{
				_columnID = dataReader.GetInt32(15);
			}
			return dataReader.Read() == false;
		}
		
   	/// <summary>
   	/// Compare to another SysXmlIndex.
   	/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
            if (!(entry is SysXmlIndex))
            {
                differenceFields = null;
                return false;
            }
	        SysXmlIndex s = (entry as SysXmlIndex);
            List<SchemaDifferenceField> fields = null;
            bool success = true;
            

            if (!ComparisonHelper.CompareString(_name, s._name, options.UseCaseSensitiveMatching))
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("Name", "name", _name, s._name, FieldDifferenceType.MainEntry));
				success = false;
			}


            if (_isUnique != s._isUnique)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("IsUnique", "is_unique", _isUnique.ToString(), s._isUnique.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnoreFileGroupAssignments)
            {


            string sourceDName = this.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, _dataSpaceID);
            string targetDName = s.Container.GetClassedObjectName(DatabaseObjectClass.DataSpace, s._dataSpaceID);
            
            if (!ComparisonHelper.CompareString(sourceDName, targetDName, options.UseCaseSensitiveMatching))
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("DataSpaceID", "data_space_id", sourceDName, targetDName, FieldDifferenceType.MainEntry));
				success = false;
			}}


            if (!options.IgnoreKeyDuplicationIgnores && _ignoreDupKey != s._ignoreDupKey)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("IgnoreDupKey", "ignore_dup_key", _ignoreDupKey.ToString(), s._ignoreDupKey.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnoreFillFactor && _fillFactor != s._fillFactor)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("FillFactor", "fill_factor", _fillFactor.ToString(), s._fillFactor.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnoreIndexPadding && _isPadded != s._isPadded)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("IsPadded", "is_padded", _isPadded.ToString(), s._isPadded.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnoreWithNoCheck && _isDisabled != s._isDisabled)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), s._isDisabled.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnorePageRowLockAllowances && _allowRowLocks != s._allowRowLocks)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("AllowRowLocks", "allow_row_locks", _allowRowLocks.ToString(), s._allowRowLocks.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnorePageRowLockAllowances && _allowPageLocks != s._allowPageLocks)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("AllowPageLocks", "allow_page_locks", _allowPageLocks.ToString(), s._allowPageLocks.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!options.IgnoreKeyIndexProperties && (_usingXmlIndexID > 0 && s._usingXmlIndexID > 0))
            {
                SysIndexObject sourceXI = this.Container.GetIndex(_objectID, _usingXmlIndexID);
                SysIndexObject targetXI = s.Container.GetIndex(s._objectID, s._usingXmlIndexID);
                
                if ((sourceXI != null) && (targetXI != null))
                {
                    IList<SchemaDifferenceField> fieldsIndex;

                    if (!sourceXI.IsEqualTo(targetXI, options, additionalDifferences, out fieldsIndex))
                    {
                        if (fields == null) { fields = new List<SchemaDifferenceField>(); }
                        fields.AddRange(fieldsIndex);
                        success = false;
                    }
                }
                else
                {
                    if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				    fields.Add(new SchemaDifferenceField("UsingXmlIndexID", "using_xml_index_id", sourceXI != null ? sourceXI.Name : "Not Found", targetXI != null ? targetXI.Name : "Not Found", FieldDifferenceType.MainEntry));
				    success = false;
                }
            }


            if (_secondaryType != s._secondaryType)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("SecondaryType", "secondary_type", _secondaryType.ToString(), s._secondaryType.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (_hasFilter != s._hasFilter)
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("HasFilter", "has_filter", _hasFilter.ToString(), s._hasFilter.ToString(), FieldDifferenceType.MainEntry));
				success = false;
			}


            if (!ComparisonHelper.CompareString(_filterDefinition, s._filterDefinition, options.UseCaseSensitiveMatching))
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("FilterDefinition", "filter_definition", _filterDefinition, s._filterDefinition, FieldDifferenceType.MainEntry));
				success = false;
			}


            string cmpColumnID = this.Container.GetColumnName(_objectID, _columnID);
            string refColumnID = s.Container.GetColumnName(s._objectID, s._columnID);
            
            if (!ComparisonHelper.CompareString(cmpColumnID, refColumnID, options.UseCaseSensitiveMatching))
			{
				if (fields == null) { fields = new List<SchemaDifferenceField>(); }
				fields.Add(new SchemaDifferenceField("ColumnID", "column_id", cmpColumnID, refColumnID, FieldDifferenceType.MainEntry));
				success = false;
			}

			differenceFields = fields;
			return success;
		}

	/// <summary>
	/// Gets referenced objects log internal.
	/// </summary>
	[XmlIgnore]
	internal override List<SysEntry> ReferencedObjectsInternal
	{
		get
		{
			List<SysEntry> entries = new List<SysEntry>();
            SysEntry temp = (_columnID != 0) ? Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID) : Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
			if (temp != null) { entries.Add(temp); }
			SysEntry obj = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
			if (obj != null) { entries.Add(obj); }
			SysEntry tempDataSpace = Container.GetClassedObject(DatabaseObjectClass.DataSpace, _dataSpaceID);
			if (tempDataSpace != null) { entries.Add(tempDataSpace); }
			SysEntry tempSecondaryXmlIndex = Container.GetIndexOrEnforcedObject(_objectID, _usingXmlIndexID);
			if (tempSecondaryXmlIndex != null) { entries.Add(tempSecondaryXmlIndex); }
            if (obj is IConstrainableObject)
            {
                foreach (SysConstraint constraint in (obj as IConstrainableObject).Constraints)
                {
                    if ((constraint is SysUniqueConstraint) ||
                        (constraint is SysPrimaryKeyConstraint))
                    {
                        entries.Add(constraint);
                    }
                }
            }
            return entries;
			}
		}
		
	/// <summary>
	/// Gets parent object log internal.
	/// </summary>
	[XmlIgnore]
	internal override SysEntry ParentObjectInternal
	{
		get
		{
			if (_columnID == 0)
			{
				return this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn,_objectID);
			}
			return this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn,_objectID,_columnID);
		}
	}
	
	/// <summary>
	/// Gets object major id.
	/// </summary>
				[XmlIgnore]
	public override int ObjectMajorId
	{
		get
		{
			return _objectID;
		}
	}

	/// <summary>
	/// Gets object minor id.
	/// </summary>
				[XmlIgnore]
	public override int ObjectMinorId
	{
		get
		{
			return _indexID;
		}
	}

	/// <summary>
	/// Gets object name.
	/// </summary>
				[XmlIgnore]
	public override string ObjectName
	{
		get
		{
			return _name;
		}
	}

	/// <summary>
	/// Gets parent major id.
	/// </summary>
				[XmlIgnore]
	public override int ParentObjectMajorId
	{
		get
		{
			return _objectID;
		}
	}

	/// <summary>
	/// Gets object schema id.
	/// </summary>
				[XmlIgnore]
	public override int ObjectSchemaId
	{
		get
		{
			return 0;
		}
	}

	/// <summary>
	/// Gets object principal id.
	/// </summary>
				[XmlIgnore]
	public override int ObjectPrincipalId
	{
		get
		{
			return 0;
		}
	}

	/// <summary>
	/// Gets the object class log.
	/// </summary>
				[XmlIgnore]
	public override DatabaseObjectClass ObjectClass
	{
		get
		{
			return DatabaseObjectClass.Index;
		}
	}

	/// <summary>
	/// Gets the object sub class log.
	/// </summary>
				[XmlIgnore]
	public override DatabaseObjectSubClass ObjectSubClass
	{
		get
		{
			return DatabaseObjectSubClass.XmlIndex;
		}
	}

	/// <summary>
	/// Gets the minimum compatibility level log.
	/// </summary>
				[XmlIgnore]
	public override DatabaseServerVersion MinimumCompatibilityLevel
	{
		get
		{
			return DatabaseServerVersion.SqlServer2005;
		}
	}

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
                return true;
        }

	/// <summary>
	/// Gets whether requires dependency checking log.
	/// </summary>
				[XmlIgnore]
	public override bool RequiresDependencyChecking
	{
		get
		{
			return false;
		}
	}

	/// <summary>
	/// Gets the representative noun log.
	/// </summary>
				[XmlIgnore]
	public override string RepresentativeNoun
	{
		get
		{
			return "XML Index";
		}
	}

	/// <summary>
	/// Gets the representative plural log.
	/// </summary>
				[XmlIgnore]
	public override string RepresentativePlural
	{
		get
		{
			return "XML Indexes";
		}
	}

	/// <summary>
	/// Gets the icon for this object.
	/// </summary>

    [XmlIgnore]
    public override Image Icon
    {
		get
		{
			return Resources.SysXMLIndex;
		}
    }
	
        /// <summary>
        /// Gets a value indicating whether the object can be compared.
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }
    	
           /// <summary>
           /// Gets whether the object has a parent container that owns securables.
           /// </summary>
                      [XmlIgnore]
           public override bool HasOwner
           {
               get
               {
                   return false;
               }
           }
       	
           /// <summary>
           /// Gets whether or not the object is schema scoped.
           /// </summary>
                      [XmlIgnore]
           public override bool IsSchemaScoped
           {
               get
               {
                   return false;
               }
           }
       
        /// <summary>
        /// Generate the script needed to create, update or edit this object.
        /// </summary>
        [Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
		    if (options == null)
		    {
		        throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
		    }

            StringBuilder builder = new StringBuilder(256);
            List<string> results = new List<string>();
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
				case ScriptGenerationType.Alter:
					{
						SysEntry parentEntry = this.ParentObject;
						if (parentEntry != null)
						{
							builder.Append("ALTER INDEX ");
							builder.AppendLine(_name.DelimitSqlIdentifier());
							builder.Append("ON ");
							builder.Append(this.Container.GetQualifiedObjectName(_objectID));
							builder.Append(_isDisabled ? " DISABLE;" : " REBUILD;");
							results.Add(builder.ToString());
						}
						break;
					}
				
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					builder.Append(this.DropScript(serverVersion));
					results.Add(builder.ToString());
					break;

            case ScriptGenerationType.Create:
            case ScriptGenerationType.CreatePostRestore:
			
			{
				SysEntry parentEntryIndex = this.ParentObject;
				if (parentEntryIndex != null)
				{
					SysEntry rootTable = parentEntryIndex.ParentObject;
					if (rootTable != null)
					{
						builder.Append("CREATE ");
						if (SecondaryType == XmlIndexSecondaryType.None)
						{
							builder.Append("PRIMARY ");
						}
						builder.Append("XML INDEX ");
						builder.AppendLine(_name.DelimitSqlIdentifier());
						builder.Append("ON ");
						builder.Append(rootTable.ObjectQualifiedName);
						builder.Append(" (");
						builder.Append(parentEntryIndex.ObjectName.DelimitSqlIdentifier());
						builder.AppendLine(")");
						
						if (SecondaryType != XmlIndexSecondaryType.None)
						{
							builder.Append("USING XML INDEX ");
							builder.AppendLine(this.Container.GetIndexName(_objectID, _usingXmlIndexID).DelimitSqlIdentifier());
							switch (SecondaryType)
							{
								case XmlIndexSecondaryType.PathSecondaryXmlIndex:
									builder.AppendLine("FOR PATH");
									break;
									
								case XmlIndexSecondaryType.ValueSecondaryXmlIndex:
									builder.AppendLine("FOR VALUE");
									break;
									
								case XmlIndexSecondaryType.PropertySecondaryXmlIndex:
									builder.AppendLine("FOR PROPERTY");
									break;
							}
						}
						
						builder.Append("WITH (");
						builder.AppendLine(_isPadded ? "PAD_INDEX = ON," : "PAD_INDEX = OFF,");
						if (_fillFactor != 0)
						{
							builder.Append("      FILLFACTOR = ");
							builder.Append(_fillFactor.ToString(CultureInfo.InvariantCulture));
							builder.AppendLine(",");
						}
                        builder.AppendLine(_allowPageLocks ? "      ALLOW_PAGE_LOCKS = ON," : "      ALLOW_PAGE_LOCKS = OFF,");
						builder.Append(_allowRowLocks ? "      ALLOW_ROW_LOCKS = ON)" : "      ALLOW_ROW_LOCKS = OFF)");
					}
					
					results.Add(builder.ToString());
					
					if (_isDisabled)
					{
						builder.Length = 0;
						builder.Append("ALTER INDEX ");
						builder.AppendLine(_name.DelimitSqlIdentifier());
						builder.Append("ON ");
						builder.Append(this.Container.GetQualifiedObjectName(_objectID));
						builder.Append(" DISABLE;");
						results.Add(builder.ToString());
					}
				}
			}
			
			
			break;
            }

            // return the generation storage for a drop script
            if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate)
            {
                return new ScriptStorage(results, warnings, this, serverVersion, generationType);
            }


            SysEntry parentObj = this.ParentObject;
            bool quotedIdentifier = true;
            bool ansiNulls = true;

            if (parentObj is SysTable)
            {
                ansiNulls = (parentObj as SysTable).UsesAnsiNulls;
            }
            else if (parentObj is SysView)
            {
                ansiNulls = (parentObj as SysView).UsesAnsiNulls;
                quotedIdentifier = (parentObj as SysView).UsesQuotedIdentifier;
            }

			return new ScriptStorage(results, warnings, this, serverVersion, generationType, quotedIdentifier, ansiNulls);
		}

		/// <summary>
		/// Get presence check sql.
		/// </summary>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder builder = new StringBuilder(128);
			builder.Append("SELECT * FROM [sys].[xml_indexes] ");
			builder.Append("WHERE ");
			builder.Append("[name] = '");
			builder.Append(_name.EscapeSqlQuotes());
			builder.Append("'");
			builder.Append(" AND ");
			builder.Append("[object_id] = OBJECT_ID('");
			builder.Append(this.Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
			builder.Append("')");
					
			return builder.ToString();
		}

		/// <summary>
		/// Gets the compatibility level.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
                if (_hasFilter) { return DatabaseServerVersion.SqlServer2008; }
				return DatabaseServerVersion.SqlServer2005;
			}
		}	}
}

#pragma warning restore
