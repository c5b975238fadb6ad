using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// A SysEntry that describes the binding of standalone rule objects to table columns.
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public sealed class SysColumnRuleBinding : SysBinding
	{
		private int _objectID;
		private int _columnID;
		private int _ruleObjectID;

		#region Public Properties

		/// <summary>
		/// Gets a descriptive name naming the rule and the column it is bound to.
		/// </summary>
		[XmlIgnore]
		public override string ObjectDesriptiveName
		{
			get
			{
				return String.Format(CultureInfo.CurrentCulture, Properties.Strings.SysColumnRuleBinding_Standalone_rule__0__bound_to_column__1___2_,
					Container.GetQualifiedObjectName(_ruleObjectID, false),
					Container.GetQualifiedObjectName(_objectID, false),
					Container.GetMinorIdObjectName(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID));
			}
		}
		/// <summary>
		/// Gets the equivalent of this object within another container.
		/// </summary>
		/// <param name="container">The container to search</param>
		/// <param name="options">The comparison options object</param>
		internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
		{
			//retrieve parent object and column
			SysEntry parentRule = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
			SysEntry column = Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID);

			//check for null
			if (parentRule == null || column == null)
				return null;

			//retrieve the objects equivalent
			SysEntry seRightRule = parentRule.GetObjectByEquivalent(container, options);
			SysEntry seRightColumn = column.GetObjectByEquivalent(container, options);

			//check for null
			if (seRightRule == null || seRightColumn == null)
				return null;

			return container.GetBindingsForObject(seRightColumn).OfType<SysColumnRuleBinding>().FirstOrDefault(scrb => scrb._ruleObjectID == seRightRule.ObjectMajorId);
		}

		/// <summary>Gets or sets the object major ID.</summary>
		public int ObjectID { get { return _objectID; }
			set
			{
				_objectID = value;
			}
		}

		/// <summary>Gets or sets the object minor ID.</summary>
		public int ColumnID { get { return _columnID; }
			set
			{
				_columnID = value;
			}
		}

		/// <summary>Gets or sets the rule id.</summary>
		public int RuleObjectID { get { return _ruleObjectID; }
			set
			{
				_ruleObjectID = value;
			}
		}
		#endregion Public Properties
		#region Constructor Methods
		/// <summary>Initializes a new instance of the <see cref="SysColumnRuleBinding"/> class.</summary>
		public SysColumnRuleBinding()
		{}

		/// <summary>Initializes a new instance of the <see cref="SysColumnRuleBinding"/> class.</summary>
		public SysColumnRuleBinding(SysColumnRuleBinding SourceObject)
		{
			Container = SourceObject.Container;
			_objectID = SourceObject.ObjectID; _columnID = SourceObject.ColumnID; _ruleObjectID = SourceObject.RuleObjectID; 
		}

		/// <summary>Initializes a new instance of the <see cref="SysColumnRuleBinding"/> class.</summary>
		/// <param name="DataReader">An <see cref="IDataReader"/> streaming database output</param>
		private SysColumnRuleBinding(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion Constructor Methods
		#region Object Methods
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) _objectID = dataReader.GetInt32(0);  //object_id 
			if (!dataReader.IsDBNull(1)) _columnID = dataReader.GetInt32(1);  //column_id 
			if (!dataReader.IsDBNull(2)) _ruleObjectID = dataReader.GetInt32(2);  //rule_object_id 
			return !dataReader.Read();
		}

		/// <summary>
		/// Returns a boolean indicating whether the two objects are equal; populates a list of differences
		/// </summary>
		/// <param name="entry">An object of a base type of SysEntry</param>
		/// <param name="options">Comparison options</param>
		/// <param name="differenceFields">List of differences</param>
		/// <returns>Returns boolean indicating whether the objects are equal</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysColumnRuleBinding)) { differenceFields = null; return false; }
			SysColumnRuleBinding sourceEntry = entry as SysColumnRuleBinding;
			List<SchemaDifferenceField> differences = null;
			bool areEqual = true;

			string rightRNOOID = Container.GetQualifiedObjectName(_ruleObjectID);
			string leftRNOOID = sourceEntry.Container.GetQualifiedObjectName(sourceEntry._ruleObjectID);
			if (!ComparisonHelper.CompareString(rightRNOOID, leftRNOOID, options.UseCaseSensitiveMatching))
			{
				if (differences == null) { differences = new List<SchemaDifferenceField>(); }
				differences.Add(new SchemaDifferenceField("RuleObjectID", "rule_object_id", rightRNOOID, leftRNOOID, Enumerations.FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			//meta, hidden IDs do not enter into major change list
			differenceFields = differences;
			return areEqual;
		}

		/// <summary>Gets a collection of SysEntry referenced by this object.</summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> returnList = new List<SysEntry>();
				if (_columnID == 0)
				{
					SysEntry table = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
					if (table != null) { returnList.Add(table); }
				}
				
				SysEntry column = _columnID != 0
					? Container.GetMinorIdObject(SchemaEngine.Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID)
					: Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
				if (column != null) { returnList.Add(column); }

				SysEntry parent = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
				if (parent != null) { returnList.Add(parent); }

				return returnList;
			}
		}

		/// <summary>Gets the parent object of this object.</summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return _columnID == 0
					? Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID)
					: Container.GetMinorIdObject(SchemaEngine.Enumerations.DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID);
			}
		}

		/// <summary>Gets the object major ID.</summary>
		[XmlIgnore]
		public override int ObjectMajorId { get { return _objectID; } }

		/// <summary>Gets the object minor ID.</summary>
		[XmlIgnore]
		public override int ObjectMinorId { get { return _columnID; } }

		/// <summary>Gets the object name.</summary>
		[XmlIgnore]
		public override string ObjectName { get { return string.Empty; } }

		/// <summary>Gets the parent object major ID.</summary>
		[XmlIgnore]
		public override int ParentObjectMajorId { get { return 0; } }
		/// <summary>Gets the schema ID of the object.</summary>
		[XmlIgnore]
		public override int ObjectSchemaId { get { return 0; } }
		/// <summary>Gets the principal ID of the object.</summary>
		[XmlIgnore]
		public override int ObjectPrincipalId { get { return 0; } }
		/// <summary>Gets the DatabaseObjectClass value for the object.</summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass { get { return DatabaseObjectClass.ColumnBinding; } }
		/// <summary>Gets the DatabaseObjectSubClass value for the object.</summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass { get { return DatabaseObjectSubClass.ColumnRuleBinding; } }
		/// <summary>Gets the minimum compatibility level for the object.</summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{ return true; }
		[XmlIgnore]
		public override bool RequiresDependencyChecking { get { return false; } }
		[XmlIgnore]
		public override string RepresentativeNoun { get { return "Column Rule Binding"; } }
		[XmlIgnore]
		public override string RepresentativePlural { get { return "Column Rule Bindings"; } }
		[XmlIgnore]
		public override System.Drawing.Image Icon { get { return Garvibex.SchemaEngine.Properties.Resources.SysColumnRuleBinding; } }
		[XmlIgnore]
		public override bool IsComparable { get { return true; } }
		[XmlIgnore]
		public override bool HasOwner { get { return false; } }
		[XmlIgnore]
		public override bool IsSchemaScoped { get { return false; } }
		#endregion Object Methods

		#region Generation Methods


		/// <summary>Generates the script for the current object.</summary>
		/// <param name="generationType">Indicates which kind of generation option to produce.</param>
		/// <param name="options">Controls the functional behavior of schema generation.</param>
		/// <param name="serverVersion">Indicates the server version for compatibility level.</param>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder builder = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					SysEntry entry = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
					if (entry is SysTable)
					{
						SysTable parentTable = entry as SysTable;
						string columnName = Container.GetColumnName(_objectID, _columnID);
						if (!string.IsNullOrEmpty(columnName))
						{
							builder.Append("sp_unbindrule '");
							builder.Append(parentTable.ObjectSchemaName.EscapeSqlQuotes().DelimitSqlIdentifier());
							builder.Append(".");
							builder.Append(parentTable.Name.EscapeSqlQuotes().DelimitSqlIdentifier());
							builder.Append(".");
							builder.Append(columnName.EscapeSqlQuotes().DelimitSqlIdentifier());
							builder.Append("'");
						}
					}
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					SysEntry pEntry = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _objectID);
					if (pEntry is SysTable)
					{
						SysTable parentTable = pEntry as SysTable;
						SysEntry parentRule = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
						if (parentRule is SysRule)
						{
							SysRule ruleEntry = parentRule as SysRule;
							string columnName = Container.GetColumnName(_objectID, _columnID);
							if (!string.IsNullOrEmpty(columnName))
							{
								builder.Append("sp_bindrule '");
								builder.Append(ruleEntry.ObjectSchemaName.EscapeSqlQuotes().DelimitSqlIdentifier());
								builder.Append(".");
								builder.Append(ruleEntry.Name.EscapeSqlQuotes().DelimitSqlIdentifier());
								builder.Append("', '");
								builder.Append(parentTable.ObjectSchemaName.EscapeSqlQuotes().DelimitSqlIdentifier());
								builder.Append(".");
								builder.Append(parentTable.Name.EscapeSqlQuotes().DelimitSqlIdentifier());
								builder.Append(".");
								builder.Append(columnName.EscapeSqlQuotes().DelimitSqlIdentifier());
								builder.Append("'");
							}
						}
					}
					break;
			}

			return new ScriptStorage(new string[] { builder.ToString() }, warnings, this, serverVersion, generationType);
		}

		/// <summary>Gets a SQL statement to test the existence of this object.</summary>
		/// <param name="serverVersion">Indicates the server version generating the check for existence.</param>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sql = new StringBuilder(128);
			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sql.Append("SELECT * FROM [syscolumns] ");
				sql.Append("WHERE ");
				sql.Append("[id] = OBJECT_ID('");
				sql.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				sql.Append("') AND [name] = '");
				sql.Append(Container.GetMinorIdObjectName(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID).EscapeSqlQuotes());
				sql.Append("'");
				sql.Append(" AND ");
				sql.Append("[domain] = OBJECT_ID('");
				sql.Append(Container.GetQualifiedObjectName(_ruleObjectID).EscapeSqlQuotes());
				sql.Append("')");
			}
			else
			{
				sql.Append("SELECT * FROM [sys].[columns] ");
				sql.Append("WHERE ");
				sql.Append("[object_id] = OBJECT_ID('");
				sql.Append(Container.GetQualifiedObjectName(_objectID).EscapeSqlQuotes());
				sql.Append("')");
				sql.Append(" AND [name] = '");
				sql.Append(Container.GetMinorIdObjectName(DatabaseObjectClass.ObjectOrColumn, _objectID, _columnID).EscapeSqlQuotes());
				sql.Append("'");
				sql.Append(" AND ");
				sql.Append("[rule_object_id] = OBJECT_ID('");
				sql.Append(Container.GetQualifiedObjectName(_ruleObjectID).EscapeSqlQuotes());
				sql.Append("')");
			}
			return sql.ToString();
		}

		#endregion Generation Methods

		/// <summary>
		/// Returns the required compatibility level for an object to script appropriately.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }
	} 	/// <summary>
	/// A SysEntry that describes the SQL Server database and it's properties.
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysDatabaseEntry : SysEntry, IServerScopeEntry 
	{
		#region Public Properties

		/// <summary>Gets or sets the database name.</summary>
		public string Name { get { return _name; }
			set
			{
				_name = value;
			}
		}
		private string _name = string.Empty;

		/// <summary>Gets or sets the database id.</summary>
		public int DatabaseID { get { return _databaseID; }
			set
			{
				_databaseID = value;
			}
		}
		private int _databaseID;
		#endregion Public Properties
		#region Constructor Methods
		/// <summary>Initializes a new instance of the <see cref="SysDatabaseEntry"/> class.</summary>
		public SysDatabaseEntry()
		{}

		/// <summary>Initializes a new instance of the <see cref="SysDatabaseEntry"/> class.</summary>
		public SysDatabaseEntry(SysDatabaseEntry SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name; _databaseID = SourceObject.DatabaseID; 
		}

		/// <summary>Initializes a new instance of the <see cref="SysDatabaseEntry"/> class.</summary>
		/// <param name="DataReader">An <see cref="IDataReader"/> streaming database output</param>
		private SysDatabaseEntry(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion Constructor Methods
		#region Object Methods
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);  //name 
			if (!dataReader.IsDBNull(1)) _databaseID = dataReader.GetInt32(1);  //database_id 
			return !dataReader.Read();
		}

		/// <summary>
		/// Returns a boolean indicating whether the two objects are equal; populates a list of differences
		/// </summary>
		/// <param name="entry">An object of a base type of SysEntry</param>
		/// <param name="options">Comparison options</param>
		/// <param name="differenceFields">List of differences</param>
		/// <returns>Returns boolean indicating whether the objects are equal</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysDatabaseEntry)) { differenceFields = null; return false; }
			SysDatabaseEntry sourceEntry = entry as SysDatabaseEntry;
			List<SchemaDifferenceField> differences = null;
			bool areEqual = true;

			if (!ComparisonHelper.CompareString(_name, sourceEntry._name, options.UseCaseSensitiveMatching))
			{
				if (differences == null) { differences = new List<SchemaDifferenceField>(); }
				differences.Add(new SchemaDifferenceField("Name", "name", _name, sourceEntry._name, Enumerations.FieldDifferenceType.MainEntry));
				areEqual = false;
			}
			//meta, hidden IDs do not enter into major change list
			differenceFields = differences;
			return areEqual;
		}

		/// <summary>Gets a collection of SysEntry referenced by this object.</summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				return new List<SysEntry>();
			}
		}

		/// <summary>Gets the parent object of this object.</summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}

		/// <summary>Gets the object major ID.</summary>
		[XmlIgnore]
		public override int ObjectMajorId { get { return _databaseID; } }

		/// <summary>Gets the object minor ID.</summary>
		[XmlIgnore]
		public override int ObjectMinorId { get { return 0; } }

		/// <summary>Gets the object name.</summary>
		[XmlIgnore]
		public override string ObjectName { get { return _name; } }

		/// <summary>Gets the parent object major ID.</summary>
		[XmlIgnore]
		public override int ParentObjectMajorId { get { return 0; } }
		/// <summary>Gets the schema ID of the object.</summary>
		[XmlIgnore]
		public override int ObjectSchemaId { get { return 0; } }
		/// <summary>Gets the principal ID of the object.</summary>
		[XmlIgnore]
		public override int ObjectPrincipalId { get { return 0; } }
		/// <summary>Gets the DatabaseObjectClass value for the object.</summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass { get { return DatabaseObjectClass.None; } }
		/// <summary>Gets the DatabaseObjectSubClass value for the object.</summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass { get { return DatabaseObjectSubClass.DatabaseEntry; } }
		/// <summary>Gets the minimum compatibility level for the object.</summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{ return true; }
		[XmlIgnore]
		public override bool RequiresDependencyChecking { get { return false; } }
		[XmlIgnore]
		public override string RepresentativeNoun { get { return "Database"; } }
		[XmlIgnore]
		public override string RepresentativePlural { get { return "Databases"; } }
		[XmlIgnore]
		public override System.Drawing.Image Icon { get { return Garvibex.SchemaEngine.Properties.Resources.SysDatabaseEntry; } }
		[XmlIgnore]
		public override bool IsComparable { get { return true; } }
		[XmlIgnore]
		public override bool HasOwner { get { return false; } }
		[XmlIgnore]
		public override bool IsSchemaScoped { get { return false; } }
		#endregion Object Methods

		#region Generation Methods


		/// <summary>Generates the script for the current object.</summary>
		/// <param name="generationType">Indicates which kind of generation option to produce.</param>
		/// <param name="options">Controls the functional behavior of schema generation.</param>
		/// <param name="serverVersion">Indicates the server version for compatibility level.</param>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder builder = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
					break;
				case ScriptGenerationType.Create:
					break;
				case ScriptGenerationType.CreatePostRestore:
					break;
			}

			return new ScriptStorage(new string[] { builder.ToString() }, warnings, this, serverVersion, generationType);
		}

		/// <summary>Gets a SQL statement to test the existence of this object.</summary>
		/// <param name="serverVersion">Indicates the server version generating the check for existence.</param>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sql = new StringBuilder(128);
			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sql.Append("SELECT * FROM [master].[dbo].[sysdatabases] ");
				sql.Append("WHERE ");
				sql.Append("[name] = '");
				sql.Append(_name.EscapeSqlQuotes());
				sql.Append("'");
			}
			else
			{
				sql.Append("SELECT * FROM [sys].[databases] ");
				sql.Append("WHERE ");
				sql.Append("[name] = '");
				sql.Append(_name.EscapeSqlQuotes());
				sql.Append("'");
			}
			return sql.ToString();
		}

		#endregion Generation Methods

		/// <summary>
		/// Returns the required compatibility level for an object to script appropriately.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel { get { return DatabaseServerVersion.SqlServer2000; } }
	} 
}
