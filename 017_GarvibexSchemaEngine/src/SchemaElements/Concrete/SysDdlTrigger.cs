using System;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Represents DDL trigger previously defined in SQL	/// Server 2005.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysDdlTrigger : SysDefinableEntry
	{
		/// <summary>
		/// Gets a flag that determines whether the definition of this		/// DDL trigger value requires a check back into the database.Since	/// DDL trigger definitions do not persist the ansi_nulls and	/// quoted_identifier settings, we need to fetch them from the	/// server any time we want to use the definition.
		/// </summary>
		[XmlIgnore]
		public override sealed bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get { return true; }
		}

		[XmlIgnore]
		public override sealed string CreateClause
		{
			get { return "TRIGGER"; }
		}
		#region String Fields
		/// <summary>
		/// The backing storage for the <see cref="Name"/> property.
		/// </summary>
		private string _name = string.Empty;

		/// <summary>
		/// Gets or sets the value for the name field.
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		#endregion
		#region Other Fields

		/// <summary>
		/// The backing storage for the <see cref="ObjectID"/> property.
		/// </summary>
		private int _objectID = 0;

		/// <summary>
		/// Gets or sets the value for the object_id field.
		/// </summary>
		public int ObjectID
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="ParentObjectID"/> property.
		/// </summary>
		private int _parentObjectID = 0;

		/// <summary>
		/// Gets or sets the value for the parent_object_id field.
		/// </summary>
		public int ParentObjectID
		{
			get { return _parentObjectID; }
			set { _parentObjectID = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="IsDisabled"/> property.
		/// </summary>
		private bool _isDisabled = false;

		/// <summary>
		/// Gets or sets the value for the is_disabled field.
		/// </summary>
		public bool IsDisabled
		{
			get { return _isDisabled; }
			set { _isDisabled = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="IsNotForReplication"/> property.
		/// </summary>
		private bool _isNotForReplication = false;

		/// <summary>
		/// Gets or sets the value for the is_not_for_replication field.
		/// </summary>
		public bool IsNotForReplication
		{
			get { return _isNotForReplication; }
			set { _isNotForReplication = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="IsInsteadOfTrigger"/> property.
		/// </summary>
		private bool _isInsteadOfTrigger = false;

		/// <summary>
		/// Gets or sets the value for the is_instead_of_trigger field.
		/// </summary>
		public bool IsInsteadOfTrigger
		{
			get { return _isInsteadOfTrigger; }
			set { _isInsteadOfTrigger = value; }
		}

		#endregion
		#region Definable Fields

		/// <summary>
		/// The backing storage for the <see cref="Definition"/> property.
		/// </summary>
		private GarbeNix.Common.Helper.CompressibleString _definition = string.Empty;

		/// <summary>
		/// Gets or sets the definition for this element.
		/// </summary>
		public override string Definition
		{
			get { return _definition; }
			set { _definition = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="UsesAnsiNulls"/> property.
		/// </summary>
		private bool _usesAnsiNulls = false;

		/// <summary>
		/// Gets or sets a value indicating whether the  	/// ANSI_NULLS option is turned on.
		/// </summary>
		public override bool UsesAnsiNulls
		{
			get { return _usesAnsiNulls; }
			set { _usesAnsiNulls = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="UsesQuotedIdentifier"/> property.
		/// </summary>
		private bool _usesQuotedIdentifier = false;

		/// <summary>
		/// Gets or sets a value indicating whether the  	/// QUOTED_IDENTIFIER option is turned on.
		/// </summary>
		public override bool UsesQuotedIdentifier
		{
			get { return _usesQuotedIdentifier; }
			set { _usesQuotedIdentifier = value; }
		}

		#endregion

		/// <summary>
		/// The backing storage for the <see cref="IsSchemaBound"/> property.
		/// </summary>
		private bool _isSchemaBound = false;

		/// <summary>
		/// Gets or sets a value indicating whether the object is bound to	/// another object.
		/// </summary>
		public override bool IsSchemaBound
		{
			get { return _isSchemaBound; }
			set { _isSchemaBound = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="IsRecompiled"/> property.
		/// </summary>
		private bool _isRecompiled = false;

		/// <summary>
		/// Gets or sets the value for the is_recompiled field.
		/// </summary>
		public bool IsRecompiled
		{
			get { return _isRecompiled; }
			set { _isRecompiled = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="NullOnNullInput"/> property.
		/// </summary>
		private bool _nullOnNullInput = false;

		/// <summary>
		/// Gets or sets the value for the null_on_null_input field.
		/// </summary>
		public bool NullOnNullInput
		{
			get { return _nullOnNullInput; }
			set { _nullOnNullInput = value; }
		}

		/// <summary>
		/// The backing storage for the <see cref="ExecuteAsPrincipalID"/> property.
		/// </summary>
		private int _executeAsPrincipalID = 0;

		/// <summary>
		/// Gets or sets the value for the execute_as_principal_id field.
		/// </summary>
		public int ExecuteAsPrincipalID
		{
			get { return _executeAsPrincipalID; }
			set { _executeAsPrincipalID = value; }
		}

		#region Children
		/// <summary>
		/// The backing storage for the <see cref="DDLTriggerEvents"/> property.
		/// </summary>
		private List<SysDDLTriggerEvent> _dDLTriggerEvents = new List<SysDDLTriggerEvent>();

		/// <summary>
		/// Gets or sets a list of child objects.
		/// </summary>
		public List<SysDDLTriggerEvent> DDLTriggerEvents
		{
			get { return _dDLTriggerEvents; }
			set { _dDLTriggerEvents = value; }
		}

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="SysDdlTrigger"/> class.
		/// </summary>
		public SysDdlTrigger()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysDdlTrigger"/> class.
		/// </summary>
		/// <param name="SourceObject">The source object.</param>
		public SysDdlTrigger(SysDdlTrigger SourceObject)
		{
			this.Container = SourceObject.Container;

			_name = SourceObject.Name;
			_objectID = SourceObject.ObjectID;
			_parentObjectID = SourceObject.ParentObjectID;
			_isDisabled = SourceObject.IsDisabled;
			_isNotForReplication = SourceObject.IsNotForReplication;
			_isInsteadOfTrigger = SourceObject.IsInsteadOfTrigger;
			_definition = SourceObject.Definition;
			_usesAnsiNulls = SourceObject.UsesAnsiNulls;
			_usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
			_isSchemaBound = SourceObject.IsSchemaBound;
			_isRecompiled = SourceObject.IsRecompiled;
			_nullOnNullInput = SourceObject.NullOnNullInput;
			_executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
			for (int item = 0; item < SourceObject.DDLTriggerEvents.Count; item++)
			{
				_dDLTriggerEvents.Add(new SysDDLTriggerEvent(SourceObject.DDLTriggerEvents[item]));
			}
		}


		/// <summary>
		/// Internal constructor used to construct from a database record.
		/// </summary>
		/// <param name="DataReader">The data reader.</param>
		private SysDdlTrigger(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Fills the fields of this object from the data reader.
		/// </summary>
		/// <param name="dataReader">The data reader.</param>
		/// <returns>False if more records are available.Returns
		/// true if the full entry was successfully acquired.	/// </returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
				_name = dataReader.GetString(0);
			if (!dataReader.IsDBNull(1))
				_objectID = dataReader.GetInt32(1);
			if (!dataReader.IsDBNull(2))
				_parentObjectID = dataReader.GetInt32(2);
			if (!dataReader.IsDBNull(3))
				_isDisabled = dataReader.GetBoolean(3);
			if (!dataReader.IsDBNull(4))
				_isNotForReplication = dataReader.GetBoolean(4);
			if (!dataReader.IsDBNull(5))
				_isInsteadOfTrigger = dataReader.GetBoolean(5);
			if (!dataReader.IsDBNull(6))
				_definition = dataReader.GetString(6);
			if (!dataReader.IsDBNull(7))
				_usesAnsiNulls = dataReader.GetBoolean(7);
			if (!dataReader.IsDBNull(8))
				_usesQuotedIdentifier = dataReader.GetBoolean(8);
			if (!dataReader.IsDBNull(9))
				_isSchemaBound = dataReader.GetBoolean(9);
			if (!dataReader.IsDBNull(10))
				_isRecompiled = dataReader.GetBoolean(10);
			if (!dataReader.IsDBNull(11))
				_nullOnNullInput = dataReader.GetBoolean(11);
			if (!dataReader.IsDBNull(12))
				_executeAsPrincipalID = dataReader.GetInt32(12);
			SysDDLTriggerEvent emptyChild;
			emptyChild = new SysDDLTriggerEvent();
			emptyChild.FromDataReader(dataReader);
			if (emptyChild.IsValid)
				_dDLTriggerEvents.Add(emptyChild);
			int childLastID = dataReader.GetInt32(1);
			while (true)
			{
				if (!dataReader.Read())
					return true;
				if (dataReader.GetInt32(1) != childLastID)
					break;
				emptyChild = new SysDDLTriggerEvent();
				emptyChild.FromDataReader(dataReader);
				if (emptyChild.IsValid)
					_dDLTriggerEvents.Add(emptyChild);
			}
			return false;
		}

		/// <summary>
		/// Determines whether the specified entry is equal to the current 		/// instance of this object, given the additional comparison 		/// options.
		/// </summary>
		/// <param name="entry">The comparison entry.</param>
		/// <param name="options">The option set to compare with.</param>
		/// <param name="additionalDifferences">The additional schema		/// difference list.</param>
		/// <param name="differenceFields">The field difference list.</param>
		/// <returns>True if the values are equal based on the options 		/// specified.</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysDdlTrigger))
			{
				differenceFields = null;
				return false;
			}

			SysDdlTrigger upcast = entry as SysDdlTrigger;
			List<SchemaDifferenceField> diffFields = null;

			bool isEqual = true;
			if (!options.IgnoreWithNoCheck && _isDisabled != upcast._isDisabled)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"IsDisabled",
						"is_disabled",
						_isDisabled.ToString(),
						upcast._isDisabled.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreNotForReplication && _isNotForReplication != upcast._isNotForReplication)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"IsNotForReplication",
						"is_not_for_replication",
						_isNotForReplication.ToString(),
						upcast._isNotForReplication.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (_isInsteadOfTrigger != upcast._isInsteadOfTrigger)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"IsInsteadOfTrigger",
						"is_instead_of_trigger",
						_isInsteadOfTrigger.ToString(),
						upcast._isInsteadOfTrigger.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (ComparisonHelper.CompareText(_definition, upcast._definition, options, false, this, upcast))
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"Definition",
						"definition",
						_definition,
						upcast._definition,
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreAnsiNulls && _usesAnsiNulls != upcast._usesAnsiNulls)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"UsesAnsiNulls",
						"uses_ansi_nulls",
						_usesAnsiNulls.ToString(),
						upcast._usesAnsiNulls.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreQuotedIdentifier && _usesQuotedIdentifier != upcast._usesQuotedIdentifier)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"UsesQuotedIdentifier",
						"uses_quoted_identifier",
						_usesQuotedIdentifier.ToString(),
						upcast._usesQuotedIdentifier.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreSchemaBinding && _isSchemaBound != upcast._isSchemaBound)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"IsSchemaBound",
						"is_schema_bound",
						_isSchemaBound.ToString(),
						upcast._isSchemaBound.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreWithRecompile && _isRecompiled != upcast._isRecompiled)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"IsRecompiled",
						"is_recompiled",
						_isRecompiled.ToString(),
						upcast._isRecompiled.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreNullOnNullInput && _nullOnNullInput != upcast._nullOnNullInput)
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"NullOnNullInput",
						"null_on_null_input",
						_nullOnNullInput.ToString(),
						upcast._nullOnNullInput.ToString(),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (!options.IgnoreObjectExecuteAsPrincipals && !ComparisonHelper.CompareString(
				this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID),
				upcast.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, upcast._executeAsPrincipalID),
				options.UseCaseSensitiveMatching))
			{
				if (diffFields == null)
					diffFields = new List<SchemaDifferenceField>();
				diffFields.Add(new SchemaDifferenceField(
						"ExecuteAsPrincipalID",
						"execute_as_principal_id",
						this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID),
						upcast.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, upcast._executeAsPrincipalID),
						FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			differenceFields = diffFields;
			return isEqual;
		}

		/// <summary>
		/// Gets a list of SysEntry objects referenced by this object, 		/// if any.
		/// </summary>
		/// <value>The referenced objects internal.</value>
		[XmlIgnore]
		internal override sealed List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> retValue = new List<SysEntry>();
				SysEntry temporaryEntry = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if (temporaryEntry != null)
					retValue.Add(temporaryEntry);
				retValue.AddRange(ReferencedExecutableObjects);
				return retValue;
			}
		}

		/// <summary>
		/// Gets the parent object.
		/// </summary>
		/// <value>The parent object.</value>
		[XmlIgnore]
		internal override sealed SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Gets the object major Id.
		/// </summary>
		/// <value>The object major id.</value>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		/// <summary>
		/// Gets the object minor Id.
		/// </summary>
		/// <value>The object minor id.</value>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		/// <value>The name of the object.</value>
		[XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		/// <summary>
		/// Gets the parent object major id.
		/// </summary>
		/// <value>The parent object major id.</value>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the object schema id.
		/// </summary>
		/// <value>The object schema id.</value>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the object principal id.
		/// </summary>
		/// <value>The object principal id.</value>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the class of this object.
		/// </summary>
		/// <value>The object class.</value>
		[XmlIgnore]
		public override sealed DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		/// <summary>
		/// Gets the subclass of this object.
		/// </summary>
		/// <value>The object sub-class.</value>
		[XmlIgnore]
		public override sealed DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.DdlTrigger; }
		}

		/// <summary>
		/// Gets the minimum compatibility level of this entry.
		/// </summary>
		/// <value>The minimum compatibility.</value>
		[XmlIgnore]
		public override sealed DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		/// <summary>
		/// Determines if this object can be supported by the target server.
		/// </summary>
		/// <param name="serverVersion">The target server.</param>
		/// <returns>True if the object is supported on the target server,
		/// otherwise returns false.</returns>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			if (ContainsFullTextIndexReference)
				return false;
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether this instance requires		/// dependency checking.Some objects, such as sys.syscolumns 
		/// records, don't require it as they are always updated if a 		/// dependent object changes.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if requires dependency checking; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		public override sealed bool RequiresDependencyChecking
		{
			get { return true; }
		}

		/// <summary>
		/// Gets a noun used to refer to this object in the generic case.
		/// </summary>
		/// <value>The representative noun.</value>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "DDL Trigger"; }
		}

		/// <summary>
		/// Gets the representative plural representation of this object.
		/// </summary>
		/// <value>The representative plural.</value>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "DDL Triggers"; }
		}

		/// <summary>
		/// Gets an associated display icon for this object.
		/// </summary>
		/// <value>The icon.</value>
		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get { return Properties.Resources.SysDDLTrigger; }
		}

		/// <summary>
		/// Gets a value indicating whether this instance is comparable.
		/// </summary>
		/// <value><c>true</c> if this instance is comparable; otherwise, 
		/// <c>false</c>.
		/// </value>
		[XmlIgnore]
		public override bool IsComparable
		{
			get { return true; }
		}

		/// <summary>
		/// Gets a value indicating whether this object has an owner.
		/// </summary>
		/// <value><c>true</c> if this object has an owner; otherwise, 
		/// <c>false</c>.
		/// </value>
		[XmlIgnore]
		public override bool HasOwner
		{
			get { return false; }
		}

		/// <summary>
		/// Gets a value indicating whether this instance is schema scoped.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this instance is schema scoped; otherwise, 
		/// <c>false</c>.
		/// </value>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return false; }
		}

		/// <summary>
		/// Converts the specific entry type into a readable SQL script.
		/// </summary>
		/// <param name="generationType">Type of generation.</param>
		/// <param name="options">The options.</param>
		/// <param name="serverVersion">The server version.</param>
		/// <returns>A structure containing the full SQL text required 		/// to create, alter or drop this object.
		/// </returns>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder temporaryString = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
			List<string> lines = new List<string>();

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					temporaryString.Append("DROP TRIGGER ");
					temporaryString.AppendLine(ObjectName.DelimitSqlIdentifier());
					temporaryString.Append("ON DATABASE;");
					lines.Add(temporaryString.ToString());
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
				case ScriptGenerationType.Alter:
					CheckDefinitionIsLoaded(options.AlwaysLoadDefinableObjectsDirectFromServer);
					if (generationType == ScriptGenerationType.Alter)
						temporaryString.Append(options.FixObjectNamesInDefinableObjects ? GenerationHelper.FixDefinableObjectName(GenerationHelper.ChangeCreateToAlter(this.Definition), this) : GenerationHelper.ChangeCreateToAlter(this.Definition));
					else
						temporaryString.Append(options.FixObjectNamesInDefinableObjects ? GenerationHelper.FixDefinableObjectName(this.Definition, this) : this.Definition);
					lines.Add(temporaryString.ToString());
					if (options.KeepTriggerOrder)
					{
						foreach (SysDDLTriggerEvent evt in _dDLTriggerEvents)
						{
							if (evt.IsFirst || evt.IsLast)
							{
								// We have to specify the execution order separately.
								StringBuilder sb = new StringBuilder(128);
								sb.Append("sp_settriggerorder\r\n  @triggername = '");
								sb.Append(ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
								sb.Append(".");
								sb.Append(_name.DelimitSqlIdentifier().EscapeSqlQuotes());
								sb.AppendLine("',");

								if (evt.IsFirst)
									sb.AppendLine("  @order       = 'First',");
								else if (evt.IsLast)
									sb.AppendLine("  @order       = 'Last',");

								sb.Append("  @stmttype    = '");
								sb.Append(evt.EventType.GetSql());
								sb.Append("'");

								lines.Add(sb.ToString());
							}
						}
					}

					if (_isDisabled)
					{
						StringBuilder sb = new StringBuilder(128);
						sb.Append("DISABLE TRIGGER ");
						sb.AppendLine(ObjectQualifiedName);
						sb.Append("ON DATABASE");
						lines.Add(sb.ToString());
					}
					break;
			}

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					return new ScriptStorage(lines, warnings, this, serverVersion, generationType);
				default:
					return new ScriptStorage(lines, warnings, this, serverVersion, generationType, _usesQuotedIdentifier, _usesAnsiNulls);
			}
		}

		private void CheckDefinitionIsLoaded(bool alwaysLoad)
		{
			if ((string.Equals(this.Definition, "!LAZY", StringComparison.OrdinalIgnoreCase) ||
				string.Equals(this.Definition, "!LOOKUP", StringComparison.OrdinalIgnoreCase) ||
				string.IsNullOrEmpty(this.Definition)) || alwaysLoad)
				Container.LoadObjectDefinition(this);
		}

		/// <summary>
		/// Gets the SqlText used to check for the presence of this object.
		/// </summary>
		/// <param name="serverVersion">The server version.</param>
		/// <returns></returns>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sb = new StringBuilder(128);
			sb.Append("SELECT * FROM [sys].[triggers] ");
			sb.Append("WHERE ");
			sb.Append("[name] = '");
			sb.Append(_name.EscapeSqlQuotes());
			sb.Append("'");
			sb.Append(" AND ");
			sb.Append("[type] = 'TR'");
			sb.Append(" AND ");
			sb.Append("[parent_class] = 0");
			return sb.ToString();
		}

		/// <summary>
		/// Gets a value indicating the prescribed server compatibility 		/// level (an alias for the database compatibility level).
		/// </summary>
		/// <value>The compatibility level.</value>
		[XmlIgnore]
		public override sealed DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}
	}
}
