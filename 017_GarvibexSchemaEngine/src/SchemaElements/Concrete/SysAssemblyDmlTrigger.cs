using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.CodeDom.Compiler;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Represents a single trigger in a single object in a SQL 2005 (or later) database implemented using an assembly.
	/// </summary>
	/// <remarks>
	/// Sql name:  SysAssemblyDmlTrigger
	/// Base Sql name:  sys.triggers (SQL 2005+)
	/// </remarks>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysAssemblyDmlTrigger : SysTableChildObject
	{
		#region private DML Trigger member variables
		
		private string _name = String.Empty;
		private int _objectID;
		private int _schemaID;
		private int _principalID;
		private int _parentObjectID;
		private bool _isDisabled;
		private bool _isNotForReplication;
		private bool _isInsteadOfTrigger;
		private int _assemblyID;
		private string _assemblyClass = String.Empty;
		private string _assemblyMethod = String.Empty;
		private bool _nullOnNullInput;
		private int _executeAsPrincipalID;
		
		#endregion

		private List<SysAssemblyDMLTriggerEvent> _assemblyDMLTriggerEvents = new List<SysAssemblyDMLTriggerEvent>();
		#region Public DML Trigger Properties
		/// <summary>
		/// Gets or sets the name of this DML Trigger.
		/// </summary>
		public override string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		/// <summary>
		/// Gets or sets the ID of this trigger.
		/// </summary>
		public override int ObjectId
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		/// <summary>
		/// Gets or sets the ID of the schema to which this trigger belongs.
		/// </summary>
		public override int SchemaId
		{
			get { return _schemaID; }
			set { _schemaID = value; }
		}
		/// <summary>
		/// Gets or sets the ID of the principal that this trigger belongs to.
		/// </summary>
		public override int PrincipalId
		{
			get { return _principalID; }
			set { _principalID = value; }
		}
		/// <summary>
		/// Gets or sets the ID of the object that this trigger is attached to.
		/// </summary>
		/// <remarks>Object IDs may change dynamically; thus, it is preferable to use object names and not IDs for references and comparison operations.</remarks>
		public int ParentObjectID
		{
			get { return _parentObjectID; }
			set { _parentObjectID = value; }
		}
		/// <summary>
		/// Gets or sets whether this trigger is disabled.
		/// </summary>
		public bool IsDisabled
		{
			get { return _isDisabled; }
			set { _isDisabled = value; }
		}
		/// <summary>
		/// Gets or sets whether this trigger is not for replication.
		/// </summary>
		public bool IsNotForReplication
		{
			get { return _isNotForReplication; }
			set { _isNotForReplication = value; }
		}
		/// <summary>
		/// Gets or sets whether this trigger is an "instead of" trigger.
		/// </summary>
		public bool IsInsteadOfTrigger
		{
			get { return _isInsteadOfTrigger; }
			set { _isInsteadOfTrigger = value; }
		}		/// <summary>
		/// Gets or sets the ID of the assembly that implements this trigger.
		/// </summary>
		public int AssemblyID
		{
			get { return _assemblyID; }
			set { _assemblyID = value; }
		}

		/// <summary>
		/// Gets or sets the class name of this trigger.
		/// </summary>
		public string AssemblyClass
		{
			get { return _assemblyClass; }
			set { _assemblyClass = value; }
		}

		/// <summary>
		/// Gets or sets the method name of this trigger.
		/// </summary>
		public string AssemblyMethod
		{
			get { return _assemblyMethod; }
			set { _assemblyMethod = value; }
		}
		/// <summary>
		/// Gets or sets whether this trigger sets null values for null input.
		/// </summary>
		public bool NullOnNullInput
		{
			get { return _nullOnNullInput; }
			set { _nullOnNullInput = value; }
		}
		/// <summary>
		/// Gets or sets the principal ID used to execute the SQL in the trigger.
		/// </summary>
		/// <remarks>-2 is the owner; positive values map to principals available in the database.</remarks>
		public int ExecuteAsPrincipalID
		{
			get { return _executeAsPrincipalID; }
			set { _executeAsPrincipalID = value; }
		}

		/// <summary>
		/// System sub-entries.  This collection contains all "sub-system" entries on this single object.
		/// For instance, all event mappings will be added to this collection.
		/// </summary>
		public List<SysAssemblyDMLTriggerEvent> AssemblyDMLTriggerEvents
		{
			get { return _assemblyDMLTriggerEvents; }
			set { _assemblyDMLTriggerEvents = value; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Default constructor for the SysAssemblyDmlTrigger class.
		/// </summary>
		public SysAssemblyDmlTrigger() : base()
		{
		}
		
		public SysAssemblyDmlTrigger(SysAssemblyDmlTrigger SourceObject)
		{
			// Set the container
			Container = SourceObject.Container;
			
			// Initialize properties
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectId;
			this._schemaID = SourceObject.SchemaId;
			this._principalID = SourceObject.PrincipalId;
			this._parentObjectID = SourceObject.ParentObjectID;
			this._isDisabled = SourceObject.IsDisabled;
			this._isNotForReplication = SourceObject.IsNotForReplication;
			this._isInsteadOfTrigger = SourceObject.IsInsteadOfTrigger;
			this._assemblyID = SourceObject.AssemblyID;
			this._assemblyClass = SourceObject.AssemblyClass;
			this._assemblyMethod = SourceObject.AssemblyMethod;
			this._nullOnNullInput = SourceObject.NullOnNullInput;
			this._executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
			
			for (int i = 0; i < SourceObject.AssemblyDMLTriggerEvents.Count; i++)
			{
				this._assemblyDMLTriggerEvents.Add(new SysAssemblyDMLTriggerEvent(SourceObject.AssemblyDMLTriggerEvents[i]));
			}
		}
		
		private SysAssemblyDmlTrigger(IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		#endregion

		#region Machinery
		/// <summary>
		/// Populates this object from a data reader.
		/// </summary>
		/// <param name="dataReader">An IDataReader supplying results from which to parse this object.</param>
		/// <returns>True when the reader has no more rows, false otherwise.</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
				_name = dataReader.GetString(0);

			if (!dataReader.IsDBNull(1))
				_objectID = dataReader.GetInt32(1);

			if (!dataReader.IsDBNull(2))
				_schemaID = dataReader.GetInt32(2);

			if (!dataReader.IsDBNull(3))
				_principalID = dataReader.GetInt32(3);

			if (!dataReader.IsDBNull(4))
				_parentObjectID = dataReader.GetInt32(4);

			if (!dataReader.IsDBNull(5))
				_isDisabled = dataReader.GetBoolean(5);

			if (!dataReader.IsDBNull(6))
				_isNotForReplication = dataReader.GetBoolean(6);

			if (!dataReader.IsDBNull(7))
				_isInsteadOfTrigger = dataReader.GetBoolean(7);

			if (!dataReader.IsDBNull(8))
				_assemblyID = dataReader.GetInt32(8);

			if (!dataReader.IsDBNull(9))
				_assemblyClass = dataReader.GetString(9);

			if (!dataReader.IsDBNull(10))
				_assemblyMethod = dataReader.GetString(10);

			if (!dataReader.IsDBNull(11))
				_nullOnNullInput = dataReader.GetBoolean(11);

			if (!dataReader.IsDBNull(12))
				_executeAsPrincipalID = dataReader.GetInt32(12);

			SysAssemblyDMLTriggerEvent AssemblyDMLTriggerEvent = new SysAssemblyDMLTriggerEvent();
			AssemblyDMLTriggerEvent.FromDataReader(dataReader);
			if (AssemblyDMLTriggerEvent.IsValid)
				_assemblyDMLTriggerEvents.Add(AssemblyDMLTriggerEvent);
				
			int ID = dataReader.GetInt32(1);
			while (dataReader.Read())
			{
				if (dataReader.GetInt32(1) != ID)
					return (false);

				AssemblyDMLTriggerEvent = new SysAssemblyDMLTriggerEvent();
				AssemblyDMLTriggerEvent.FromDataReader(dataReader);
				if (AssemblyDMLTriggerEvent.IsValid)
					_assemblyDMLTriggerEvents.Add(AssemblyDMLTriggerEvent);
			}
			return (true);
		}

		/// <summary>
		/// Determines if this system DML Trigger is equal to another and returns a list of the differences.
		/// </summary>
		/// <param name="entry">A SysAssemblyDmlTrigger object with which to compare.</param>
		/// <param name="options">Comparison options</param>
		/// <param name="additionalDifferences">Any dependency issues encountered.</param>
		/// <param name="differenceFields">The differences encountered.</param>
		/// <returns>True when the objects are logically identical, false otherwise.</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<Comparison.SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysAssemblyDmlTrigger))
			{
				differenceFields = null;
				return (false);
			}
			SysAssemblyDmlTrigger o = entry as SysAssemblyDmlTrigger;

			List<SchemaDifferenceField> resultList = null;
			bool resultValue = true;

			// Compare parent object by name
			string parentObjectStr = Container.GetQualifiedObjectName(_parentObjectID);
			string parentObjectStrT = o.Container.GetQualifiedObjectName(o._parentObjectID);
			if (!ComparisonHelper.CompareString(parentObjectStr, parentObjectStrT, options.UseCaseSensitiveMatching))
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "ParentObjectID", "parent_object_id", parentObjectStr,
					    parentObjectStrT, FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Optionally compare IsDisabled
			if (!options.IgnoreWithNoCheck && _isDisabled != o._isDisabled)
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "IsDisabled", "is_disabled", _isDisabled.ToString(),
					    o._isDisabled.ToString(), FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Optionally compare IsNotForReplication
			if (!options.IgnoreNotForReplication && _isNotForReplication != o._isNotForReplication)
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "IsNotForReplication", "is_not_for_replication", _isNotForReplication.ToString(),
					    o._isNotForReplication.ToString(), FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Compare IsInsteadOfTrigger
			if (_isInsteadOfTrigger != o._isInsteadOfTrigger)
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "IsInsteadOfTrigger", "is_instead_of_trigger", _isInsteadOfTrigger.ToString(),
					    o._isInsteadOfTrigger.ToString(), FieldDifferenceType.MainEntry));
				resultValue = false;
			}
			string assemblyStr = Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
			string assemblyStrT = o.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, o._assemblyID);
			if (!ComparisonHelper.CompareString(assemblyStr, assemblyStrT, options.UseCaseSensitiveMatching))
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "AssemblyID", "assembly_id", assemblyStr,
					    assemblyStrT, FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Compare AssemblyClass
			if (!ComparisonHelper.CompareString(_assemblyClass, o._assemblyClass, options.UseCaseSensitiveMatching))
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "AssemblyClass", "assembly_class", _assemblyClass,
					    o._assemblyClass, FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Compare AssemblyMethod
			if (!ComparisonHelper.CompareString(_assemblyMethod, o._assemblyMethod, options.UseCaseSensitiveMatching))
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "AssemblyMethod", "assembly_method", _assemblyMethod,
					    o._assemblyMethod, FieldDifferenceType.MainEntry));
				resultValue = false;
			}
			// Optionally compare NullOnNullInput
			if (!options.IgnoreNullOnNullInput && _nullOnNullInput != o._nullOnNullInput)
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(),
					    o._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
				resultValue = false;
			}

			// Optionally compare Execute As user
			if (!options.IgnoreObjectExecuteAsPrincipals)
			{
				string executeAsStr = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				string executeAsStrT = o.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, o._executeAsPrincipalID);
				if (!ComparisonHelper.CompareString(executeAsStr, executeAsStrT, options.UseCaseSensitiveMatching))
				{
					if (resultList == null)
						resultList = new List<SchemaDifferenceField>();
					resultList.Add(new SchemaDifferenceField(
						    "ExecuteAsPrincipalID", "execute_as_principal_id", executeAsStr,
						    executeAsStrT, FieldDifferenceType.MainEntry));
					resultValue = false;
				}
			}


			// SubObject Count
			if (this._assemblyDMLTriggerEvents.Count != o._assemblyDMLTriggerEvents.Count)
			{
				if (resultList == null)
					resultList = new List<SchemaDifferenceField>();
				resultList.Add(new SchemaDifferenceField(
					    "Event Count", "Event Count", this._assemblyDMLTriggerEvents.Count.ToString(),
					    o._assemblyDMLTriggerEvents.Count.ToString(), FieldDifferenceType.SubEntryCount));
				resultValue = false;
			}			
			else
			{
				this._assemblyDMLTriggerEvents.Sort();
				o._assemblyDMLTriggerEvents.Sort();
				for( int i = 0; i < this._assemblyDMLTriggerEvents.Count; i++ )
				{
					SysAssemblyDMLTriggerEvent sub = this._assemblyDMLTriggerEvents[i];
					SysAssemblyDMLTriggerEvent subT = o._assemblyDMLTriggerEvents[i];
					
					if (sub.EventType != subT.EventType)
					{
						if (resultList == null)
							resultList = new List<SchemaDifferenceField>();
						resultList.Add(new SchemaDifferenceField(
							"EventType (SubObject " + i.ToString() + ")",
							"type (SubObject " + i.ToString() + ")",
							sub.EventType.ToString(),
							subT.EventType.ToString(), FieldDifferenceType.SubEntry));
						resultValue = false;
					}
					
					if (sub.IsFirst != subT.IsFirst)
					{
						if (resultList == null)
							resultList = new List<SchemaDifferenceField>();
						resultList.Add(new SchemaDifferenceField(
							"IsFirst (SubObject " + i.ToString() + ")",
							"is_first (SubObject " + i.ToString() + ")",
							sub.IsFirst.ToString(),
							subT.IsFirst.ToString(), FieldDifferenceType.SubEntry));
						resultValue = false;
					}			
					if (sub.IsLast != subT.IsLast)
					{
						if (resultList == null)
							resultList = new List<SchemaDifferenceField>();
						resultList.Add(new SchemaDifferenceField(
							"IsLast (SubObject " + i.ToString() + ")",
							"is_last (SubObject " + i.ToString() + ")",
							sub.IsLast.ToString(),
							subT.IsLast.ToString(), FieldDifferenceType.SubEntry));
						resultValue = false;
					}			
				}
			}
			differenceFields = resultList;
			return (resultValue);
		}
		#endregion

		#region Additional Properties
		[System.Xml.Serialization.XmlIgnore()]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> resultList = new List<SysEntry>();

				// Principal
                SysEntry prin = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (prin != null) resultList.Add(prin);

				// Parent Object
                SysEntry obj = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
				if (obj != null) resultList.Add(obj);

				// Assembly
				SysEntry assembly = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
				if (assembly != null) resultList.Add(assembly);

				// Execute as principal
				SysEntry execPrin = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if (execPrin != null) resultList.Add(execPrin);

				return (resultList);
			}
		}
				[System.Xml.Serialization.XmlIgnore()]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return(Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID));
			}
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectMinorId
		{
			get { return 0; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override string ObjectName
		{
			get { return _name; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override int ParentObjectMajorId
		{
			get { return this._parentObjectID; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectSchemaId
		{
			get { return _schemaID; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.AssemblyDmlTrigger; }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		/// <summary>
		/// DML Triggers are transactable--always. 
		/// </summary>
		/// <param name="serverVersion">The ServerVersion.</param>
		/// <returns>System.Boolean.</returns>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return(true);
		}
		
		/// <summary>
		/// This object does not have any possibility to require dependency checking.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool RequiresDependencyChecking
		{
			get { return(false); }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override string RepresentativeNoun
		{
			get { return("Assembly DML Trigger"); }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override string RepresentativePlural
		{
			get { return("Assembly DML Triggers"); }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override System.Drawing.Image Icon
		{
			get { return(Resources.SysAssemblyDMLTrigger); }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsComparable
		{
			get { return(true); }
		}
		[System.Xml.Serialization.XmlIgnore()]
		public override bool HasOwner
		{
			get { return(true); }
		}
		/// <summary>
		/// SysAssemblyDmlTrigger objects are schema-scoped. 
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public override bool IsSchemaScoped
		{
			get { return(true); }
		}
		
		#endregion

		#region Machinery
		/// <summary>
		/// Scripts a SysAssemblyDmlTrigger object.
		/// </summary>
		/// <param name="generationType">Type of the scrip generation.</param>
		/// <param name="options">Generation options</param>
		/// <param name="serverVersion">The ServerVersion.</param>
		/// <returns>The generated scripts.</returns>
		[System.ComponentModel.LocalizableAttribute(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType,
			GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException(
					"Options must be a valid GenerationOptions structure", "options");
			}
			// Declare local variables and local functions
			StringBuilder resultString = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = 
				new List<ScriptGenerationWarning>(0);
			List<string> resultStrings = new List<string>(); 

			// Scripting Logic
			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					resultString.Append("DROP TRIGGER ");
					resultString.Append(ObjectQualifiedName);
					resultStrings.Add(resultString.ToString());
					break;
				case ScriptGenerationType.CreatePostRestore:
				case ScriptGenerationType.Create:
					SysEntry owner = ParentObject;
					if (owner != null)
					{
						resultString.Append("CREATE TRIGGER ");
						resultString.AppendLine(ObjectQualifiedName);
						resultString.Append("ON ");
						resultString.AppendLine(owner.ObjectQualifiedName);

						// EXECUTE AS Options
						if (_executeAsPrincipalID > 0)
						{
							SysEntry execAs = Container.GetClassedObject(
								DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
							if (execAs is SysDatabasePrincipal)
							{
								SysDatabasePrincipal princ = execAs as SysDatabasePrincipal;
								resultString.Append("WITH EXECUTE AS ");
								resultString.AppendLine(princ.Name.DelimitSqlIdentifier());
							}
						}
						else if (_executeAsPrincipalID == -2)	// Owner
						{
							resultString.AppendLine("WITH EXECUTE AS OWNER");
						}
						resultString.Append((_isInsteadOfTrigger) ? "INSTEAD OF " : "AFTER ");
						bool atFirst = true;
						foreach (SysAssemblyDMLTriggerEvent evt in _assemblyDMLTriggerEvents)
						{
							DmlTriggerEvent type = evt.EventType;
							if (!atFirst)
								resultString.Append(", ");
							atFirst = false;
							resultString.Append(type.GetSql());
							if (evt.IsFirst || evt.IsLast)
							{
								if (options.KeepTriggerOrder)
								{
									// Append a triggerorder command to maintain first/last sorting
									// Should execute after the trigger is scripted
									StringBuilder triggerCommand = new StringBuilder(128);
									triggerCommand.Append("sp_settriggerorder\r\n  @triggername = '");
									triggerCommand.Append(ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
									triggerCommand.Append(".");
									triggerCommand.Append(_name.DelimitSqlIdentifier().EscapeSqlQuotes());
									triggerCommand.AppendLine("',");
									if (evt.IsFirst)
										triggerCommand.AppendLine("  @order       = 'First',");
									else if (evt.IsLast)
										triggerCommand.AppendLine("  @order       = 'Last',");
									triggerCommand.Append("  @stmttype    = '");
									triggerCommand.Append(evt.EventType.GetSql());
									triggerCommand.Append("'");
									resultStrings.Add(triggerCommand.ToString());
								}
							}
						}
						resultString.AppendLine();

						SysEntry _assembly = Container.GetClassedObject(
							DatabaseObjectClass.Assembly, _assemblyID);
						if(_assembly is SysAssembly)
						{
							SysAssembly _assemblytmp = _assembly as SysAssembly;
							resultString.Append("AS EXTERNAL NAME ");
							resultString.Append(_assemblytmp.Name.DelimitSqlIdentifier());
							resultString.Append(".");
							resultString.Append(_assemblyClass.DelimitSqlIdentifier());
							resultString.Append(".");
							resultString.Append(_assemblyMethod.DelimitSqlIdentifier());
						}	
					}
					resultStrings.Insert(0, resultString.ToString());
					break;
			}
			return new ScriptStorage(resultStrings, warnings, this, serverVersion, generationType);
		}


		/// <summary>
		/// Gets the presence check SQL.  When executed, if the output is not false (usually a null value), the object is considered present.
		/// </summary>
		/// <param name="serverVersion">The ServerVersion.</param>
		/// <returns>System.String.</returns>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder resultString = new StringBuilder(128);
			resultString.Append("SELECT * FROM [sys].[triggers] ");
			resultString.Append("WHERE ");
			resultString.Append("[object_id] = OBJECT_ID(N'");
			resultString.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
			resultString.Append("')");
			resultString.Append(" AND ");
			resultString.Append("[type] = 'TA'");
			resultString.Append(" AND ");
			resultString.Append("[parent_class] = 1");
			return resultString.ToString();
		}
		#endregion

		/// <summary>
		/// Gets the compatibility level needed to support this object.
		/// </summary>
		/// <returns>DatabaseServerVersion.</returns>
		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		/// <summary>
		/// If the `Azure_Safe` option is specified, this provides a test for whether this can be scripted by that. 
		/// </summary>
		public override bool IsSupportedOnAzure
		{
			get
			{
				return(false);
			}
		}
	}
    
    /// <summary>
    /// Represents a database assembly DML trigger event mapping
    /// </summary>
    /// <remarks>
    /// sql name:  SysAssemblyDMLTriggerEvent
    /// Base sql name:  Not applicable.
    /// </remarks>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]  
	public class SysAssemblyDMLTriggerEvent : SysSubEntry, IComparable
	{
		#region private DMLTriggerEvent member variables

		private bool _isValid;
		private DmlTriggerEvent _eventType;
		private bool _isFirst;
		private bool _isLast;
		#endregion 

		#region Public DMLTriggerEvent Properties
		/// <summary>
		/// **Internal Use**
		/// Gets a value indicating whether this instance is valid.
		/// </summary>
		/// <remarks>
		/// When this value is set to <c>true</c>, the Application knows that all of the values in this row can be used in the 
		/// database.  This allows us to ignore empty rows that come from "outer joins" on the objects data base tables.
		/// </remarks>
		[System.Xml.Serialization.XmlIgnore()]
		public bool IsValid
		{
			get { return _isValid; }
		}
		/// <summary>
		/// Gets or sets the type of the mapped DML event.
		/// </summary>
		/// <value>The type of the mapped DML event.</value>
		public DmlTriggerEvent EventType
		{
			get { return _eventType; }
			set { _eventType = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is first.
		/// </summary>
		/// <value><c>true</c> if this instance is first; otherwise, <c>false</c>.</value>
		/// <remarks>When no true values exist in this object, it is considered 
		/// to not be first in its group.</remarks>
		public bool IsFirst
		{
			get { return _isFirst; }
			set { _isFirst = value; }
		}
		/// <summary>
		/// Gets or sets a value indicating whether this instance is last.
		/// </summary>
		/// <value><c>true</c> if this instance is last; otherwise, <c>false</c>.</value>
		/// <remarks>When no true values exist in this object, it is considered 
		/// to not be last in its group.</remarks>
		public bool IsLast
		{
			get { return _isLast; }
			set { _isLast = value; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyDMLTriggerEvent"/> class.
		/// </summary>
		public SysAssemblyDMLTriggerEvent() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyDMLTriggerEvent"/> class.
		/// </summary>
		/// <param name="SourceObject">The source object.</param>
		public SysAssemblyDMLTriggerEvent(SysAssemblyDMLTriggerEvent SourceObject) : base()
		{
			// Initialize properties
			this._eventType = SourceObject.EventType;
			this._isFirst = SourceObject.IsFirst;
			this._isLast = SourceObject.IsLast;
		}
		
		private SysAssemblyDMLTriggerEvent(IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		#endregion

		#region Machinery
		/// <summary>
		/// Populates this object from a data reader.
		/// </summary>
		/// <param name="dataReader">An IDataReader supplying results from which to parse this object.</param>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(13))
			{
				_eventType = (DmlTriggerEvent)dataReader.GetInt32(13);
				_isValid = true;			
			}
			if (!dataReader.IsDBNull(14))
			{
				_isFirst = (dataReader.GetBoolean(14));
				_isValid = true;			
			}
			if (!dataReader.IsDBNull(15))
			{
				_isLast = (dataReader.GetBoolean(15));
				_isValid = true;			
			}
			return (false);
		}

		/// <summary>
		/// Compares to.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <returns>System.Int32.</returns>
		public int CompareTo(object obj)
		{
			if (obj is SysAssemblyDMLTriggerEvent)
			{
				SysAssemblyDMLTriggerEvent MappedEvent = obj as SysAssemblyDMLTriggerEvent;
				return(_eventType.CompareTo(MappedEvent._eventType));
			}
			else throw new ArgumentException("Cannot compare an object of type SysAssemblyDMLTriggerEvent with an object of a different type", "obj");
		}
		#endregion
	}
    
    /// <summary>
    /// Represents a database assembly reference
    /// </summary>
    /// <remarks>
    /// sql name:  SysAssemblyReference
    /// Base sql name:  Not applicable.
    /// </remarks>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]  
	public class SysAssemblyReference : SysSubEntry, IComparable
	{
		#region private Assembly Reference member variables

		private bool _isValid;
		private int _referencedAssemblyID;
		#endregion 

		#region Public Assembly Reference Properties
		/// <summary>
		/// **Internal Use**
		/// Gets a value indicating whether this instance is valid.
		/// </summary>
		/// <remarks>
		/// When this value is set to <c>true</c>, the Application knows that all of the values in this row can be used in the 
		/// database.  This allows us to ignore empty rows that come from "outer joins" on the objects data base tables.
		/// </remarks>
		[System.Xml.Serialization.XmlIgnore()]
		public bool IsValid
		{
			get { return _isValid; }
		}
		/// <summary>
		/// Gets or sets the referenced assembly ID.
		/// </summary>
		/// <value>The referenced assembly ID.</value>
		public int ReferencedAssemblyID
		{
			get { return _referencedAssemblyID; }
			set { _referencedAssemblyID = value; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyReference"/> class.
		/// </summary>
		public SysAssemblyReference() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyReference"/> class.
		/// </summary>
		/// <param name="SourceObject">The source object.</param>
		public SysAssemblyReference(SysAssemblyReference SourceObject) : base()
		{
			// Initialize properties
			this._referencedAssemblyID = SourceObject.ReferencedAssemblyID;
		}
		
		private SysAssemblyReference(IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		#endregion

		#region Machinery
		/// <summary>
		/// Populates this object from a data reader.
		/// </summary>
		/// <param name="dataReader">An IDataReader supplying results from which to parse this object.</param>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(7))
			{
				_referencedAssemblyID = dataReader.GetInt32(7);
				_isValid = true;			
			}
			return (false);
		}

		/// <summary>
		/// Compares to.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <returns>System.Int32.</returns>
		public int CompareTo(object obj)
		{
			if (obj is SysAssemblyReference)
			{
				SysAssemblyReference AssemblyRef = obj as SysAssemblyReference;
				return(_referencedAssemblyID.CompareTo(AssemblyRef._referencedAssemblyID));
			}
			else throw new ArgumentException("Cannot compare an object of type SysAssemblyReference with an object of a different type", "obj");
		}
		#endregion
	}
    
    /// <summary>
    /// Represents a table function order column 
    /// </summary>
    /// <remarks>
    /// sql name:  SysAssemblyTableFunctionOrderColumn
    /// Base sql name:  Not applicable.
    /// </remarks>
    [GeneratedCode("SchemaEngineCodeGenerator", "1")]  
	public class SysAssemblyTableFunctionOrderColumn : SysSubEntry, IComparable
	{
		#region private  Table Function Order Column member variables

		private bool _isValid;
		private int _orderColumnID;
		private int _columnID;
		private bool _isDescending;
		#endregion 

		#region Public  Table Function Order Column Properties
		/// <summary>
		/// **Internal Use**
		/// Gets a value indicating whether this instance is valid.
		/// </summary>
		/// <remarks>
		/// When this value is set to <c>true</c>, the Application knows that all of the values in this row can be used in the 
		/// database.  This allows us to ignore empty rows that come from "outer joins" on the objects data base tables.
		/// </remarks>
		[System.Xml.Serialization.XmlIgnore()]
		public bool IsValid
		{
			get { return _isValid; }
		}
		/// <summary>
		/// Gets or sets the order column id.
		/// </summary>
		/// <value>The order column id.</value>
		public int OrderColumnID
		{
			get { return _orderColumnID; }
			set { _orderColumnID = value; }
		}
		/// <summary>
		/// Gets or sets the column id.
		/// </summary>
		/// <value>The column id.</value>
		public int ColumnID
		{
			get { return _columnID; }
			set { _columnID = value; }
		}
		/// <summary>
		/// Gets or sets a value indicating whether this instance is descending.
		/// </summary>
		/// <value><c>true</c> if this instance is descending; otherwise, <c>false</c>.</value>
		public bool IsDescending
		{
			get { return _isDescending; }
			set { _isDescending = value; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyTableFunctionOrderColumn"/> class.
		/// </summary>
		public SysAssemblyTableFunctionOrderColumn() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysAssemblyTableFunctionOrderColumn"/> class.
		/// </summary>
		/// <param name="SourceObject">The source object.</param>
		public SysAssemblyTableFunctionOrderColumn(SysAssemblyTableFunctionOrderColumn SourceObject) : base()
		{
			// Initialize properties
			this._orderColumnID = SourceObject.OrderColumnID;
			this._columnID = SourceObject.ColumnID;
			this._isDescending = SourceObject.IsDescending;
		}
		
		private SysAssemblyTableFunctionOrderColumn(IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		#endregion

		#region Machinery
		/// <summary>
		/// Populates this object from a data reader.
		/// </summary>
		/// <param name="dataReader">An IDataReader supplying results from which to parse this object.</param>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(9))
			{
				_orderColumnID = dataReader.GetInt32(9);
				_isValid = true;			
			}
			if (!dataReader.IsDBNull(10))
			{
				_columnID = dataReader.GetInt32(10);
				_isValid = true;			
			}
			if (!dataReader.IsDBNull(11))
			{
				_isDescending = (dataReader.GetBoolean(11));
				_isValid = true;			
			}
			return (false);
		}

		/// <summary>
		/// Compares to.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <returns>System.Int32.</returns>
		public int CompareTo(object obj)
		{
			if (obj is SysAssemblyTableFunctionOrderColumn)
			{
				SysAssemblyTableFunctionOrderColumn TableFunctionOrderColumn = obj as SysAssemblyTableFunctionOrderColumn;
				return(_orderColumnID.CompareTo(TableFunctionOrderColumn._orderColumnID));
			}
			else throw new ArgumentException("Cannot compare an object of type SysAssemblyTableFunctionOrderColumn with an object of a different type", "obj");
		}
		#endregion
	}
}
