using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	/// This class encapsulates a statistics on a table or column.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysStatistics : SysIndexObject
	{
		#region Internal Data Members

		private string _name = string.Empty;
		private int _objectID = 0;
		private bool _autoCreated = false;
		private bool _userCreated = false;
		private bool _noRecompute = false;
		private bool _hasFilter = false;
		private bool _isIndexStatistics = false;
		private string _filterDefinition = string.Empty;
		private List<SysStatisticsColumn> _statisticsColumns = new List<SysStatisticsColumn>();

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region Overridden SysIndexObject, SysEntry Properties

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Index columns for this index
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override IEnumerable<SysIndexColumn> IndexedColumns
		{ 
			get
			{
				return (from ssc in _statisticsColumns
						select new SysIndexColumn()
						{
							ColumnID = ssc.ColumnID,
							IndexColumnID = 0,
							IsDescendingKey = false,
							IsIncludedColumn = false,
							KeyOrdinal = 0,
							PartitionOrdinal = 0 
						});
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Get the sys columns for this index.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override IEnumerable<SysColumn> IndexedObjectColumns 
		{
			get
			{
				foreach (SysStatisticsColumn statsColumn in _statisticsColumns)
				{
					SysEntry entry = this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, statsColumn.ColumnID);
					if (entry is SysColumn)
					{
						yield return entry as SysColumn;
					}
				}
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Index ID
		/// </summary>
		public override int IndexId { get; set; }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// The DataSpaceID always becomes 0 since statistics must be created on the PRIMARY filegroup.
		/// </summary>
		public override int DataSpaceId
		{
			get
			{
				return 0;
			}

			set
			{ }
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// This member is irrelevant for an statistics.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsPrimaryKeyIndex
		{
			get
			{
				return false;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// This member is irrelevant for an statistics.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsUniqueConstraintIndex
		{
			get
			{
				return false;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// This member is irrelevant for an statistics.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsUniqueIndex
		{
			get
			{
				return false;
			}
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region Public SysStatistics-Specific Properties

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets the object ID of the parent table or column
		/// </summary>
		public int ObjectID
		{
			get
			{
				return _objectID;
			}
			set
			{
				_objectID = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets the name
		/// </summary>
		public override string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets the statistics ID
		/// </summary>
		public int StatsID
		{
			get
			{
				return IndexId;
			}

			set
			{
				IndexId = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets a value indicating whether the statistics was automatically created
		/// </summary>
		public bool AutoCreated
		{
			get
			{
				return _autoCreated;
			}

			set
			{
				_autoCreated = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets a value indicating whether the statistics was created by the admin
		/// </summary>
		public bool UserCreated
		{
			get
			{
				return _userCreated;
			}

			set
			{
				_userCreated = value;
			}
		}
		
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets a value indicating whether the statistics is created with NORECOMPUTE
		/// </summary>
		public bool NoRecompute
		{
			get
			{
				return _noRecompute;
			}

			set
			{
				_noRecompute = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets a value indicating whether the statistics has a filter
		/// </summary>
		public bool HasFilter
		{
			get
			{
				return _hasFilter;
			}

			set
			{
				_hasFilter = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets the statistics WHERE clause
		/// </summary>
		public string FilterDefinition
		{
			get
			{
				return _filterDefinition;
			}

			set
			{
				_filterDefinition = value;
			}
		}
		
		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets a value indicating whether the statistics is an index statistics
		/// </summary>
		public bool IsIndexStatistics
		{
			get
			{
				return _isIndexStatistics;
			}

			set
			{
				_isIndexStatistics = value;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets or sets the statistics columns
		/// </summary>
		public List<SysStatisticsColumn> StatisticsColumns
		{
			get
			{
				return _statisticsColumns;
			}

			set
			{
				_statisticsColumns = value;
			}
		}

		#endregion
		
		/////////////////////////////////////////////////////////////////////////////////////////
		#region Constructor

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Initializes a new instance of the SysStatistics class as an empty statistics
		/// </summary>
		public SysStatistics() : base()
		{
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Copy Constructor. Creates a statistics with the same data as the one provided.
		/// </summary>
		public SysStatistics(SysStatistics SourceObject) : base()
		{
			Container = SourceObject.Container;
			_objectID = SourceObject.ObjectID;
			_name = SourceObject.Name;

			StatsID = SourceObject.StatsID;

			_autoCreated = SourceObject.AutoCreated;
			_userCreated = SourceObject.UserCreated;
			_noRecompute = SourceObject.NoRecompute;
			_hasFilter = SourceObject.HasFilter;
			_filterDefinition = SourceObject.FilterDefinition;
			_isIndexStatistics = SourceObject.IsIndexStatistics;

			for (int i=0; i<SourceObject.StatisticsColumns.Count; ++i)
			{
				_statisticsColumns.Add(new SysStatisticsColumn(SourceObject.StatisticsColumns[i]));
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Constructor based on a data reader. Calls the FromDataReader() method.
		/// </summary>
		private SysStatistics(System.Data.IDataReader DataReader) : base()
		{
			this.FromDataReader(DataReader);
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region FromDataReader Overridden Method

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Populates the current instance based on the current instance provided by the
		/// IDataReader. The reader must be pointing to the expected sp_help output.
		/// </summary>
		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			// I already know that all the fields are valid.
			if (!dataReader.IsDBNull(0)) _objectID = dataReader.GetInt32(0);
			if (!dataReader.IsDBNull(1)) _name = dataReader.GetString(1);
			if (!dataReader.IsDBNull(2)) StatsID = dataReader.GetInt32(2);
			if (!dataReader.IsDBNull(3)) _autoCreated = dataReader.GetBoolean(3);
			if (!dataReader.IsDBNull(4)) _userCreated = dataReader.GetBoolean(4);
			if (!dataReader.IsDBNull(5)) _noRecompute = dataReader.GetBoolean(5);
			if (!dataReader.IsDBNull(6)) _hasFilter = dataReader.GetBoolean(6);
			if (!dataReader.IsDBNull(7)) _filterDefinition = dataReader.GetString(7);
			if (!dataReader.IsDBNull(10)) _isIndexStatistics = dataReader.GetBoolean(10);

			// These columns are repeated in the result set.
			SysStatisticsColumn column = new SysStatisticsColumn();
			column.FromDataReader(dataReader);
			if (column.IsValid)
			{
				this._statisticsColumns.Add(column);
			}

			int ContinuationObjectId = dataReader.GetInt32(0);
			int ContinuationIndexID = dataReader.GetInt32(2);
			while (true)
			{
				if (!dataReader.Read())
				{
					// True means the reader has no more rows
					return (true);
				}

				if ((dataReader.GetInt32(0) != ContinuationObjectId) ||
					(dataReader.GetInt32(2) != ContinuationIndexID))
				{
					break;
				}

				// Same format as above.
				column = new SysStatisticsColumn();
				column.FromDataReader(dataReader);
				if (column.IsValid)
				{
					this._statisticsColumns.Add(column);
				}
			}

			// False means the reader already points to the next object
			return (false);
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region Overridden SysEntry Methods

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Compares data between instances and returns a list of differences.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysStatistics))
			{
				differenceFields = null;
				return false;
			}

			SysStatistics MySource = entry as SysStatistics;
		
			// Define my difference field list
			List<SchemaDifferenceField> MyDifferences = null;

			// Evaluate the equality of the statistics.
			bool MyResult = true;

			if (this._noRecompute != MySource._noRecompute)
			{
				if (MyDifferences == null)
				{ MyDifferences = new List<SchemaDifferenceField>(); }
				MyDifferences.Add(new SchemaDifferenceField("NoRecompute", "no_recompute", this._noRecompute.ToString(), MySource._noRecompute.ToString(), FieldDifferenceType.MainEntry));
				MyResult = false;
			}

			{
				if (this._hasFilter != MySource._hasFilter)
				{
					if (MyDifferences == null)
					{ MyDifferences = new List<SchemaDifferenceField>(); }
					MyDifferences.Add(new SchemaDifferenceField("HasFilter", "has_filter", this._hasFilter.ToString(), MySource._hasFilter.ToString(), FieldDifferenceType.MainEntry));
					MyResult = false;
				}
				if (!ComparisonHelper.CompareString(this._filterDefinition, MySource._filterDefinition, options.UseCaseSensitiveMatching))
				{
					if (MyDifferences == null)
					{ MyDifferences = new List<SchemaDifferenceField>(); }
					MyDifferences.Add(new SchemaDifferenceField("FilterDefinition", "filter_definition", this._filterDefinition, MySource._filterDefinition, FieldDifferenceType.MainEntry));
					MyResult = false;
				}
			}


			if (this._statisticsColumns.Count != MySource._statisticsColumns.Count)
			{
				if (MyDifferences == null)
				{ MyDifferences = new List<SchemaDifferenceField>(); }
				MyDifferences.Add(new SchemaDifferenceField("Column Count", "Column Count", this._statisticsColumns.Count.ToString(), MySource._statisticsColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
				MyResult = false;
			}
			else
			{
				this._statisticsColumns.Sort();
				MySource._statisticsColumns.Sort();
				for (int i = 0; i < this._statisticsColumns.Count; ++i)
				{
					SysStatisticsColumn MyStatisticsColumn = this._statisticsColumns[i];
					SysStatisticsColumn InStatisticsColumn = MySource._statisticsColumns[i];

					string MyColumnName = this.Container.GetColumnName(this._objectID, MyStatisticsColumn.ColumnID);
					string InColumnName = MySource.Container.GetColumnName(MySource._objectID, InStatisticsColumn.ColumnID);

					if (!ComparisonHelper.CompareString(MyColumnName, InColumnName, options.UseCaseSensitiveMatching))
					{
						if (MyDifferences == null)
						{ MyDifferences = new List<SchemaDifferenceField>(); }
						MyDifferences.Add(new SchemaDifferenceField("ColumnID (SubObject " + (i).ToString() + ")", "column_id (SubObject " + (i).ToString() + ")", MyColumnName, InColumnName, FieldDifferenceType.SubEntry));
						MyResult = false;
					}
				}
			}

			differenceFields = MyDifferences;
			return MyResult;
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region Internal Helper Methods

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the list of objects referenced by this one.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> MyObjects = new List<SysEntry>();

				// Add the parent object.
				SysEntry ParentObject = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
				if (ParentObject != null) MyObjects.Add(ParentObject);

				List<int> SourceColumns = new List<int>();
				for (int i = 0; i < this._statisticsColumns.Count; ++i)
				{
					if (!SourceColumns.Contains(this._statisticsColumns[i].ColumnID))
					{
						SourceColumns.Add(this._statisticsColumns[i].ColumnID);
					}
				}

				for (int i = 0; i < SourceColumns.Count; ++i)
				{
					SysEntry GetEntry = this.Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, SourceColumns[i]);
					if (GetEntry != null) MyObjects.Add(GetEntry);
				}

				return (MyObjects);
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the parent object for this index.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
			}
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region Virtual Id/Name/Property Accessor Implementations

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the table object ID
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectMajorId { get {return _objectID;}}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the statistics ID
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectMinorId { get {return IndexId;}}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the statistics name.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override string ObjectName { get {return _name;}}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the parent object's ID.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override int ParentObjectMajorId { get {return _objectID;}}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets zero.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectSchemaId { get {return 0;}}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets zero.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectPrincipalId { get {return 0;}}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region IEditableSchemaObject Implementations

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the statistics object class name.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseObjectClass ObjectClass { get { return DatabaseObjectClass.Index; } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the statistics object sub class name.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass { get { return DatabaseObjectSubClass.Statistics; } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the minimum allowed SQL server version that deals with this particular schema element.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseServerVersion MinimumCompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Determines if this object can be included or excluded separately.
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets a value indicating whether this object requires dependency checking.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool RequiresDependencyChecking
		{ get { return (false); } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the representative noun
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override string RepresentativeNoun
		{
			get
			{
				return "Statistics Collection";
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the plural form of the representative noun
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override string RepresentativePlural
		{
			get
			{
				return "Statistics Collections";
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets an icon that represents this object type.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override Image Icon
		{
			get
			{
				return Garvibex.SchemaEngine.Properties.Resources.SysStatistics;
			}
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets a value indicating whether this object can be compared
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsComparable { get { return (!_isIndexStatistics && _userCreated); } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets a value indicating whether this object has an owner.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool HasOwner
		{ get { return (false); } }

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Determines if the object is a schema-scoped object
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsSchemaScoped
		{ get { return (false); } }

		/// <summary>
		/// Gets the SQL Server version required by this statistics; filtered statistics
		/// require SQL Server 2008 or higher.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				if(!_hasFilter)
					return DatabaseServerVersion.SqlServer2000;
				else
					return DatabaseServerVersion.SqlServer2008;
			}
		}

		#endregion

		/////////////////////////////////////////////////////////////////////////////////////////
		#region SQL File Access and Content-Related Methods

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the SQL code necessary to recreate this object in the database.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder ScriptText = new StringBuilder(256);
			List<ScriptGenerationWarning> Warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					SysEntry ParentObject = this.ParentObject;
					if (ParentObject != null)
					{
						ScriptText.Append("DROP STATISTICS ");
						ScriptText.Append(ParentObject.ObjectQualifiedName);
						ScriptText.Append(".");
						ScriptText.Append(this.Name.DelimitSqlIdentifier());
					}
					break;

				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					SysEntry ParentObject2 = this.ParentObject;
					if (ParentObject2 != null)
					{
						ScriptText.Append("CREATE STATISTICS ");
						ScriptText.AppendLine(this._name.DelimitSqlIdentifier());
						ScriptText.Append("ON ");
						ScriptText.Append(ParentObject2.ObjectQualifiedName);
						ScriptText.Append(" ");

						// Evaluate my columns
						StringBuilder MyColumnList = new StringBuilder(1024);
						this._statisticsColumns.Sort();
						foreach (SysStatisticsColumn statisticsColumn in this._statisticsColumns)
						{
							MyColumnList.Append((MyColumnList.Length > 0) ? ", " : " ");
							MyColumnList.Append(this.Container.GetColumnName(this._objectID, statisticsColumn.ColumnID).DelimitSqlIdentifier());
						}

						ScriptText.AppendLine("(");
						ScriptText.AppendLine(MyColumnList.ToString());
						ScriptText.Append(")");

						// Add the WHERE clause if necessary.
						if (_hasFilter && !string.IsNullOrEmpty(_filterDefinition))
						{
							if (VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2008))
							{
								ScriptText.AppendLine();
								ScriptText.Append("WHERE ");
								ScriptText.Append(_filterDefinition);
							}
							else
							{
								//  Special case. Versions prior to 2008 don't have WHERE clauses to rely on. Generate a warning and skip it.
								Warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.SysStatistics_WHERE_clause_cannot_be_specified_for_versions_of_SQL_Server_prior_to_2008__WHERE_clause_for_statistics_collection__0__will_not_be_generated_, this.ObjectDesriptiveName), this));
							}
						}
						
						if (_noRecompute)
						{
							ScriptText.AppendLine();
							ScriptText.Append("WITH NORECOMPUTE");
						}
					}
					break;

			}
			return (new ScriptStorage(new string[] { ScriptText.ToString() }, Warnings, this, serverVersion, generationType));
		}

		/////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Gets the SQL code that determines whether the current object can be replaced.
		/// </summary>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder ReturnText = new StringBuilder(128);

			// Go forth and look
			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				ReturnText.Append("SELECT * FROM [sysindexes] ");
				ReturnText.Append("WHERE ");
				ReturnText.Append("[name] = '");
				ReturnText.Append(this.Name.EscapeSqlQuotes());
				ReturnText.Append("'");
				ReturnText.Append(" AND ");
				ReturnText.Append("[id] = OBJECT_ID('");
				ReturnText.Append(this.Container.GetQualifiedObjectName(this._objectID).EscapeSqlQuotes());
				ReturnText.Append("')");
			}
			else
			{
				ReturnText.Append("SELECT * FROM [sys].[stats] ");
				ReturnText.Append("WHERE ");
				ReturnText.Append("[name] = '");
				ReturnText.Append(this.Name.EscapeSqlQuotes());
				ReturnText.Append("'");
				ReturnText.Append(" AND ");
				ReturnText.Append("[object_id] = OBJECT_ID('");
				ReturnText.Append(this.Container.GetQualifiedObjectName(this._objectID).EscapeSqlQuotes());
				ReturnText.Append("')");
			}
			return (ReturnText.ToString());
		}

		#endregion
	}
}
