using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Represents a sequence object within a database schema.
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysSequence : SysObject
	{
		#region Generated Properties

		/// <summary>
		/// Overridable function that determines if the edge can implement an ALTER statement to
		/// convert the starting database to the target database.
		/// </summary>
		/// <param name="differenceFields">An IList of SchemaDifferenceField objects describing the target edge's database.</param>
		/// <param name="direction">Controls the direction the synchronization connects between the source and target database.</param>
		/// <param name="alternateScriptGenerationType">The generation type to use when ALTER is supported; when it is not, the caller drops and re-creates the sequence.</param>
		/// <returns>Returns a system-supplied value that indicates whether the edge can generate an ALTER statement.</returns>
		/// <remarks>
		/// Differences in the start value or the user type cannot be applied with an alter
		/// </remarks>
		public override bool CanAlter(IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction
			, out ScriptGenerationType alternateScriptGenerationType)
		{
			alternateScriptGenerationType = ScriptGenerationType.Alter;
			return differenceFields.All(sdf => sdf.FieldName != "StartValue" && sdf.FieldName != "UserTypeID");
		}

		/// <summary>
		/// The level of ALTER script generation supported by this entry.
		/// </summary>
		[XmlIgnore]
		public override AlterGenerationSupport SupportsAlter
		{
			get { return AlterGenerationSupport.Extended; }
		}

		/// <summary>
		/// Database Name of Entry
		/// </summary>
		public override string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// Object ID
		/// </summary>
		public override int ObjectId
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		/// <summary>
		/// Principal ID
		/// </summary>
		public override int PrincipalId
		{
			get { return _principalID; }
			set { _principalID = value; }
		}

		/// <summary>
		/// Schema ID
		/// </summary>
		public override int SchemaId
		{
			get { return _schemaID; }
			set { _schemaID = value; }
		}

		/// <summary>
		/// Parent Object ID
		/// </summary>
		public int ParentObjectID
		{
			get { return _parentObjectID; }
			set { _parentObjectID = value; }
		}

		///	<summary>
		/// Start Value on Sequence
		///	</summary>
		public object StartValue
		{
			get { return _startValue; }
			set { _startValue = value; }
		}

		///	<summary>
		/// Increment
		///	</summary>
		public object Increment
		{
			get { return _increment; }
			set { _increment = value; }
		}

		///	<summary>
		/// Minimum Value
		///	</summary>
		public object MinimumValue
		{
			get { return _minimumValue; }
			set { _minimumValue = value; }
		}

		///	<summary>
		/// Maximum Value
		///	</summary>
		public object MaximumValue
		{
			get { return _maximumValue; }
			set { _maximumValue = value; }
		}

		///	<summary>
		/// True if Sequence is cycled, false otherwide
		///	</summary>
		public bool IsCycling
		{
			get { return _isCycling; }
			set { _isCycling = value; }
		}

		///	<summary>
		/// True if Sequence is cached, false otherwide
		///	</summary>
		public bool IsCached
		{
			get { return _isCached; }
			set { _isCached = value; }
		}

		///	<summary>
		/// Cache Size
		///	</summary>
		public int CacheSize
		{
			get { return _cacheSize; }
			set { _cacheSize = value; }
		}

		///	<summary>
		/// User Type that it support, int, bigint, smallint, tinyint
		///	</summary>
		public int UserTypeID
		{
			get { return _userTypeID; }
			set { _userTypeID = value; }
		}
		#endregion

		#region Class Members

		/// <summary>
		/// Object ID
		/// </summary>
		private int _objectID;

		/// <summary>
		/// Principal ID
		/// </summary>
		private int _principalID;

		/// <summary>
		/// Schema ID
		/// </summary>
		private int _schemaID;

		/// <summary>
		/// Parent Object ID
		/// </summary>
		private int _parentObjectID;

		///	<summary>
		/// Start Value on Sequence
		///	</summary>
		private object _startValue;

		///	<summary>
		/// Increment
		///	</summary>
		private object _increment;

		///	<summary>
		/// Minimum Value
		///	</summary>
		private object _minimumValue;

		///	<summary>
		/// Maximum Value
		///	</summary>
		private object _maximumValue;

		///	<summary>
		/// True if Sequence is cycled, false otherwide
		///	</summary>
		private bool _isCycling;

		///	<summary>
		/// True if Sequence is cached, false otherwide
		///	</summary>
		private bool _isCached;

		///	<summary>
		/// Cache Size
		///	</summary>
		private int _cacheSize;

		///	<summary>
		/// User Type that it support, int, bigint, smallint, tinyint
		///	</summary>
		private int _userTypeID;

		/// <summary>
		/// Database Name of Entry
		/// </summary>
		private string _name = string.Empty;
		#endregion

		#region Constructors and Generated Methods

		/// <summary>
		/// Local data public constructor.
		/// </summary>
		public SysSequence()
		{
		}

		///	<summary>
		/// Copy constructor
		///	</summary>
		///	<param name="SourceObject">The object to copy from into the constructed object.</param>
		public SysSequence(SysSequence SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_objectID = SourceObject.ObjectId;
			_principalID = SourceObject.PrincipalId;
			_schemaID = SourceObject.SchemaId;
			_parentObjectID = SourceObject.ParentObjectID;
			_startValue = SourceObject.StartValue;
			_increment = SourceObject.Increment;
			_minimumValue = SourceObject.MinimumValue;
			_maximumValue = SourceObject.MaximumValue;
			_isCycling = SourceObject.IsCycling;
			_isCached = SourceObject.IsCached;
			_cacheSize = SourceObject.CacheSize;
			_userTypeID = SourceObject.UserTypeID;
		}

		/// <summary>
		/// Private constructor reserved for static methods of this generated class.
		/// </summary>
		private SysSequence(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Local data population
		/// </summary>
		/// <param name="dataReader">The datareader from which to pull the data.</param>
		/// <returns>Returns true if there are no more results to read on the reader.</returns>
		///	<remarks>
		///	<u>Single Table Public Columns:</u><br /><br />
		///	<b>Name</b> is representative of the table column: 
		///	<i>[sys].[sequences].[name]</i><br />
		///	<b>ObjectID</b> is representative of the table column: 
		///	<i>[sys].[sequences].[object_id]</i><br />
		///	<b>PrincipalID</b> is representative of the table column: 
		///	<i>[sys].[sequences].[principal_id]</i><br />
		///	<b>SchemaID</b> is representative of the table column: 
		///	<i>[sys].[sequences].[schema_id]</i><br />
		///	<b>ParentObjectID</b> is representative of the table column: 
		///	<i>[sys].[sequences].[parent_object_id]</i><br />
		///	<b>StartValue</b> is representative of the table column: 
		///	<i>[sys].[sequences].[start_value]</i><br />
		///	<b>Increment</b> is representative of the table column: 
		///	<i>[sys].[sequences].[increment]</i><br />
		///	<b>MinimumValue</b> is representative of the table column: 
		///	<i>[sys].[sequences].[minimum_value]</i><br />
		///	<b>MaximumValue</b> is representative of the table column: 
		///	<i>[sys].[sequences].[maximum_value]</i><br />
		///	<b>IsCycling</b> is representative of the table column: 
		///	<i>[sys].[sequences].[is_cycling]</i><br />
		///	<b>IsCached</b> is representative of the table column: 
		///	<i>[sys].[sequences].[is_cached]</i><br />
		///	<b>CacheSize</b> is representative of the table column: 
		///	<i>[sys].[sequences].[cache_size]</i><br />
		///	<b>UserTypeID</b> is representative of the table column: 
		///	<i>[sys].[sequences].[user_type_id]</i><br />
		///	</remarks>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
				_name = dataReader.GetString(0);

			if (!dataReader.IsDBNull(1))
				_objectID = dataReader.GetInt32(1);

			if (!dataReader.IsDBNull(2))
				_principalID = dataReader.GetInt32(2);

			if (!dataReader.IsDBNull(3))
				_schemaID = dataReader.GetInt32(3);

			if (!dataReader.IsDBNull(4))
				_parentObjectID = dataReader.GetInt32(4);

			if (!dataReader.IsDBNull(5))
				_startValue = dataReader.GetValue(5);

			if (!dataReader.IsDBNull(6))
				_increment = dataReader.GetValue(6);

			if (!dataReader.IsDBNull(7))
				_minimumValue = dataReader.GetValue(7);

			if (!dataReader.IsDBNull(8))
				_maximumValue = dataReader.GetValue(8);

			if (!dataReader.IsDBNull(9))
				_isCycling = dataReader.GetBoolean(9);

			if (!dataReader.IsDBNull(10))
				_isCached = dataReader.GetBoolean(10);

			if (!dataReader.IsDBNull(11))
				_cacheSize = dataReader.GetInt32(11);

			if (!dataReader.IsDBNull(12))
				_userTypeID = dataReader.GetInt32(12);

			return !dataReader.Read();
		}

		/// <summary>
		/// Used to compare SysEntry objects at the differing element level.
		/// </summary>
		/// <param name="entry">The entry to which to compare.</param>
		/// <param name="options">Context-specific options that may adjust comparison.</param>
		/// <param name="additionalDifferences">Allows for additional differences to be added to the schema comparison.</param>
		/// <param name="differenceFields">The list from the comparison to be returned by IsEqualTo. This field may accept null array initialization by calling code.</param>
		/// <returns>True if the SysEntries are equivalent, false otherwise.</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysSequence))
			{
				differenceFields = null;
				return false;
			}

			SysSequence innerEntry = (entry as SysSequence);
			List<SchemaDifferenceField> dfList = null;
			bool retValue = true;
			// Begin Field Checks
			if (!options.IgnoreObjectPrincipals)
			{
				var thisPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				var entryPrincipal = innerEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, innerEntry._principalID);
				if (!ComparisonHelper.CompareString(thisPrincipal, entryPrincipal, options.UseCaseSensitiveMatching))
				{
					if (dfList == null)
						dfList = new List<SchemaDifferenceField>();
					dfList.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipal, entryPrincipal, FieldDifferenceType.MainEntry));
					retValue = false;
				}
			}
			var thisSchema = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			var entrySchema = innerEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, innerEntry._schemaID);
			if (!ComparisonHelper.CompareString(thisSchema, entrySchema, options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchema, entrySchema, FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (!ComparisonHelper.CompareString(_startValue.ToString(), innerEntry._startValue.ToString(), options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("StartValue", "start_value", _startValue.ToString(), innerEntry._startValue.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (!ComparisonHelper.CompareString(_increment.ToString(), innerEntry._increment.ToString(), options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("Increment", "increment", _increment.ToString(), innerEntry._increment.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (!ComparisonHelper.CompareString(_minimumValue.ToString(), innerEntry._minimumValue.ToString(), options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("MinimumValue", "minimum_value", _minimumValue.ToString(), innerEntry._minimumValue.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (!ComparisonHelper.CompareString(_maximumValue.ToString(), innerEntry._maximumValue.ToString(), options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("MaximumValue", "maximum_value", _maximumValue.ToString(), innerEntry._maximumValue.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (_isCycling != innerEntry._isCycling)
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("IsCycling", "is_cycling", _isCycling.ToString(), innerEntry._isCycling.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (_isCached != innerEntry._isCached)
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("IsCached", "is_cached", _isCached.ToString(), innerEntry._isCached.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			if (_cacheSize != innerEntry._cacheSize)
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("CacheSize", "cache_size", _cacheSize.ToString(), innerEntry._cacheSize.ToString(), FieldDifferenceType.MainEntry));
				retValue = false;
			}
			var thisType = Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID);
			var entryType = innerEntry.Container.GetClassedObjectName(DatabaseObjectClass.Type, innerEntry._userTypeID);
			if (!ComparisonHelper.CompareString(thisType, entryType, options.UseCaseSensitiveMatching))
			{
				if (dfList == null)
					dfList = new List<SchemaDifferenceField>();
				dfList.Add(new SchemaDifferenceField("UserTypeID", "user_type_id", thisType, entryType, FieldDifferenceType.MainEntry));
				retValue = false;
			}

			differenceFields = dfList;
			return retValue;
		}

		/// <summary>
		/// A list of object names that back the SysEntry subclass. This is used for the name resolver.
		/// </summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> Retlist = new List<SysEntry>();
				var reference = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (reference != null)
				{
					Retlist.Add(reference);
				}
				reference = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (reference != null)
				{
					Retlist.Add(reference);
				}
				reference = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
				if (reference != null)
				{
					Retlist.Add(reference);
				}
				return Retlist;
			}
		}

		/// <summary>
		/// An internal member that returns the parent of this entry, which for a sequence is its schema.
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get { return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID); }
		}

		///	<summary>
		/// Object ID
		///	</summary>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		///	<summary>
		/// Object Minor ID - Typically for Columns, Always 0
		///	</summary>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		///	<summary>
		/// Object Name
		///	</summary>
		[XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		///	<summary>
		/// Parent Object ID
		///	</summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return _parentObjectID; }
		}

		///	<summary>
		/// Object Schema ID
		///	</summary>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return _schemaID; }
		}

		///	<summary>
		/// Object Principal ID
		///	</summary>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}

		///	<summary>
		/// ObjectClass
		///	</summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		///	<summary>
		/// ObjectSubClass
		///	</summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.Sequence; }
		}

		/// <summary>
		/// A system-supplied, computed version that indicates the minimum backwards-compatibility version that the class supports.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2012; }
		}

		/// <summary>
		/// Reports if the SysEntry can participate in a transaction in the destined server version.
		/// For example, a CLR procedure would return false since it cannot run in a T-SQL transaction.
		/// </summary>
		/// <returns>True if the generation should be wrapped in a transaction, false otherwise.</returns>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Indicates whether the object requires that a dependency list be generated.
		/// At this time, the most prominent example is a table (which might have CONSTRAINTS that reference other objects).
		/// </summary>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}

		/// <summary>
		/// A friendly read-only description of the tree object type. (Example 'Table').
		/// </summary>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "Sequence"; }
		}

		/// <summary>
		/// A friendly read-only plural description of the tree object type. (Example 'Tables').
		/// </summary>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "Sequences"; }
		}

		/// <summary>
		/// A GDI+ image that represents the object type.
		/// </summary>
		[XmlIgnore]
		public override Image Icon
		{
			get { return Resources.SysSequence; }
		}

		/// <summary>
		/// Returns if the SysEntry has comparison capabilities.
		/// </summary>
		[XmlIgnore]
		public override bool IsComparable
		{
			get { return true; }
		}

		/// <summary>
		/// Indicates whether the object has an owner.
		/// </summary>
		[XmlIgnore]
		public override bool HasOwner
		{
			get { return true; }
		}

		/// <summary>
		/// Indicates whether the object is scoped at the schema level within a database.
		/// </summary>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return true; }
		}

		#endregion

		#region Script Generation
		/// <summary>
		/// Script Generation
		/// </summary>
		/// <param name="generationType">The type of script that needs to be generated.</param>
		/// <param name="options">Generation Options that are guarunteed to not be null.</param>
		/// <param name="serverVersion">The version of the server for which to generate the script</param>
		/// <returns>A ScriptStorage object that contains the script, logical docpath, and warning messages.</returns>
		/// <exception cref="System.ArgumentException">Thrown when options is null.</exception>
		[Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			var T_SQL = new StringBuilder(256);
			var warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					T_SQL.Append("DROP SEQUENCE ");
					T_SQL.Append(ObjectSchemaName.DelimitSqlIdentifier());
					T_SQL.Append(".");
					T_SQL.Append(_name.DelimitSqlIdentifier());
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					T_SQL.Append("CREATE SEQUENCE ");
					T_SQL.Append(ObjectSchemaName.DelimitSqlIdentifier());
					T_SQL.Append(".");
					T_SQL.AppendLine(_name.DelimitSqlIdentifier());
					T_SQL.Append("AS ");
					T_SQL.AppendLine(Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID)
						.DelimitSqlIdentifier());
					if (_startValue != null)
					{
						T_SQL.Append("START WITH ").AppendLine(_startValue.ToString());
					}

					if (_increment != null)
					{
						T_SQL.Append("INCREMENT BY ").AppendLine(_increment.ToString());
					}
					if (_minimumValue != null)
					{
						T_SQL.Append("MINVALUE ").AppendLine(_minimumValue.ToString());
					}
					if (_maximumValue != null)
					{
						T_SQL.Append("MAXVALUE ").AppendLine(_maximumValue.ToString());
					}

					T_SQL.AppendLine(_isCycling ? "CYCLE" : "NO CYCLE");
					if (_isCached)
					{
						if (_cacheSize > 0)
						{
							T_SQL.Append("CACHE ").AppendLine(_cacheSize.ToString(CultureInfo.InvariantCulture));
						}
						else
						{
							T_SQL.AppendLine("CACHE");
						}
					}
					else
					{
						T_SQL.AppendLine("NO CACHE");
					}
					break;
				case ScriptGenerationType.Alter:
					T_SQL.Append("ALTER SEQUENCE ");
					T_SQL.Append(ObjectSchemaName.DelimitSqlIdentifier());
					T_SQL.Append(".");
					T_SQL.AppendLine(_name.DelimitSqlIdentifier());
					if (_increment != null)
					{
						T_SQL.Append("INCREMENT BY ").AppendLine(_increment.ToString());
					}
					if (_minimumValue != null)
					{
						T_SQL.Append("MINVALUE ").AppendLine(_minimumValue.ToString());
					}
					if (_maximumValue != null)
					{
						T_SQL.Append("MAXVALUE ").AppendLine(_maximumValue.ToString());
					}

					T_SQL.AppendLine(_isCycling ? "CYCLE" : "NO CYCLE");
					if (_isCached)
					{
						if (_cacheSize > 0)
						{
							T_SQL.Append("CACHE ").AppendLine(_cacheSize.ToString(CultureInfo.InvariantCulture));
						}
						else
						{
							T_SQL.AppendLine("CACHE");
						}
					}
					else
					{
						T_SQL.AppendLine("NO CACHE");
					}
					break;
			}

			return new ScriptStorage(new[] { T_SQL.ToString() }, warnings, this, serverVersion, generationType);
		}
		#endregion

		#region Presence Checks
		/// <summary>
		/// SQL Check for the existence of the sequence
		/// </summary>
		/// <param name="serverVersion">The version of the server for which to generate the command text.</param>
		/// <returns>SQL to determine if object exists.</returns>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			var checkSql = new StringBuilder(128);
			checkSql.Append("SELECT * FROM [sys].[sequences] ");
			checkSql.Append("WHERE ");
			checkSql.Append("[name] = '");
			checkSql.Append(_name.EscapeSqlQuotes());
			checkSql.Append("'");

			return checkSql.ToString();
		}
		#endregion

		#region Internal Version Members
		/// <summary>
		/// A read-only property that this entry's minimum level of compatibility, specifically where the scripter needs special handling.
		/// In the case where the level of compatibility is less than the compatibility level, all special handling is disabled.
		/// </summary>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2012; }
		}
		#endregion
	}
}
