using System;
using System.Collections;
using System.Data;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Drawing;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.Common.Sql;

///<summary>Part of a set of classes that provides the ability to automatically generate CREATE/DROP scripts for SQL Server 2000/2005 replacement databases, or tables.</summary>

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator","1")] public sealed class SysDefaultConstraint : SysDefinableConstraint
	{
	#region Declarations
		//Table Columns
		string _name = string.Empty;
		int _objectID;
		int _principalID;
		int _schemaID;
		int _parentObjectID;
		int _parentColumnID;
		string _definition = string.Empty;
		bool _isSystemNamed;
		bool _isTableConstraint;
	#endregion

	#region Properties
		[XmlIgnore()] internal sealed override string ConstraintSignature
		{
			get
			{
				StringBuilder result = new StringBuilder(1024);
				result.Append("DF");
				result.Append(Container.GetColumnName(_parentObjectID, _parentColumnID));
				result.Append(_definition.RemoveEqualisedBrackets(true));
				return result.ToString();
			}
		}
	#endregion

	#region SysEntry Properties
		public override string Name
		{
			get{return _name;}
			set{_name = value;}
		}
		public override int ObjectId
		{
			get{return _objectID;}
			set{_objectID = value;}
		}
		public override int PrincipalId
		{
			get{return _principalID;}
			set{_principalID = value;}
		}
		public override int SchemaId
		{
			get{return _schemaID;}
			set{_schemaID = value;}
		}
	#endregion

	#region SysDefinableConstraint Properties
		public int ParentObjectID
		{
			get{return _parentObjectID;}
			set{_parentObjectID = value;}
		}
		public int ParentColumnID
		{
			get{return _parentColumnID;}
			set{_parentColumnID = value;}
		}
	#endregion

	#region SysDefinableObject Properties
		public override string Definition
		{
			get{return _definition;}
			set{_definition = value;}
		}
	#endregion

	#region ConstraintEntry Properties
		public bool IsSystemNamed
		{
			get{return _isSystemNamed;}
			set{_isSystemNamed = value;}
		}
		public bool IsTableConstraint
		{
			get{return _isTableConstraint;}
			set{_isTableConstraint = value;}
		}
	#endregion

	#region Constructors
		///<summary>Initializes a new instance of the SysDefaultConstraint class.</summary>
		public SysDefaultConstraint() {}

		///<summary>Initializes a new instance of the SysDefaultConstraint class, a copy of an existing instance.</summary>
		public SysDefaultConstraint(SysDefaultConstraint SourceObject)
		{
			this.Container = SourceObject.Container;
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectId;
			this._principalID = SourceObject.PrincipalId;
			this._schemaID = SourceObject.SchemaId;
			this._parentObjectID = SourceObject.ParentObjectID;
			this._parentColumnID = SourceObject.ParentColumnID;
			this._definition = SourceObject.Definition;
			this._isSystemNamed = SourceObject.IsSystemNamed;
			this._isTableConstraint = SourceObject.IsTableConstraint;
		}

		///<summary>Initializes a new instance of the SysDefaultConstraint class using an open IDataReader.</summary>
		private SysDefaultConstraint(IDataReader DataReader) {FromDataReader(DataReader);}
	#endregion

	#region Functions
		///<summary>Populates the current object with values from an IDataReader.</summary>
		///<param name="dataReader">The IDataReader from which to take the values.</param>
		///<returns>A boolean value indicating if the end of the result set was encountered.</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			//Handle mandatory fields
			if(!dataReader.IsDBNull(0)) {_name = dataReader.GetString(0);}
			if(!dataReader.IsDBNull(1)) {_objectID = dataReader.GetInt32(1);}
			if(!dataReader.IsDBNull(2)) {_principalID = dataReader.GetInt32(2);}
			if(!dataReader.IsDBNull(3)) {_schemaID = dataReader.GetInt32(3);}
			if(!dataReader.IsDBNull(4)){_parentObjectID = dataReader.GetInt32(4);}
			if(!dataReader.IsDBNull(5)){_parentColumnID = dataReader.GetInt32(5);}

			//Handle optional fields
			if(!dataReader.IsDBNull(6)){_definition = dataReader.GetString(6);}
			if(!dataReader.IsDBNull(7)){_isSystemNamed = dataReader.GetBoolean(7);}
			if(!dataReader.IsDBNull(8)){_isTableConstraint = dataReader.GetBoolean(8);}
			return !dataReader.Read();
		}

		///<summary>Compares the current structure to an existing instance to determine if both are functionally equal.</summary>
		///<param name="entry">The instance to compare against.</param>
		///<param name="options">The ComparisonOptions to use.</param>
		///<param name="additionalDifferences">An optional collection of previously identified differences.</param>
		///<param name="differenceFields">A collection showing any non-equal fields, or null if the structures are completely equal.</param>
		///<returns>A boolean value indicating if the current instance is functionally equal to the supplied instance.</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if(!(entry is SysDefaultConstraint))
			{
				differenceFields = null;
				return false;
			}

			SysDefaultConstraint evaluationTarget = entry as SysDefaultConstraint;
			List<SchemaDifferenceField> differences = null;
			bool result = true;

			//PrincipalID
			if(!options.IgnoreObjectPrincipals)
			{
				string thisPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string targetPrincipalName = evaluationTarget.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, evaluationTarget._principalID);
				if(!ComparisonHelper.CompareString(thisPrincipalName, targetPrincipalName, options.UseCaseSensitiveMatching))
				{
					if(differences == null) {differences = new List<SchemaDifferenceField>();}
					differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName, targetPrincipalName, FieldDifferenceType.MainEntry));
					result = false;
				}
			}

			//SchemaID
			string thisSchemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			string targetSchemaName = evaluationTarget.Container.GetClassedObjectName(DatabaseObjectClass.Schema, evaluationTarget._schemaID);
			if(!ComparisonHelper.CompareString(thisSchemaName, targetSchemaName, options.UseCaseSensitiveMatching))
			{
				if(differences == null) {differences = new List<SchemaDifferenceField>();}
				differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchemaName, targetSchemaName, FieldDifferenceType.MainEntry));
				result = false;
			}

			//ParentObjectID
			string thisParentName = Container.GetQualifiedObjectName(_parentObjectID);
			string targetParentName = evaluationTarget.Container.GetQualifiedObjectName(evaluationTarget._parentObjectID);
			if(!ComparisonHelper.CompareString(thisParentName, targetParentName, options.UseCaseSensitiveMatching))
			{
				if(differences == null) {differences = new List<SchemaDifferenceField>();}
				differences.Add(new SchemaDifferenceField("ParentObjectID", "parent_object_id", thisParentName, targetParentName, FieldDifferenceType.MainEntry));
				result = false;
			}

			//Definition
			if(ComparisonHelper.CompareText(_definition, evaluationTarget._definition, options, true, this, evaluationTarget))
			{
				if(differences == null) {differences = new List<SchemaDifferenceField>();}
				differences.Add(new SchemaDifferenceField("Definition", "definition", _definition, evaluationTarget._definition, FieldDifferenceType.MainEntry));
				result = false;
			}

			differenceFields = differences;
			return result;
		}
	#endregion

	#region SchemaEntry Members
		[XmlIgnore()] internal sealed override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> result = new List<SysEntry>();

				SysEntry entry = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if(entry != null) {result.Add(entry);}

				entry = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if(entry != null) {result.Add(entry);}

				entry = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
				if(entry != null) {result.Add(entry);}

				entry = (_parentColumnID != 0)?Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID, _parentColumnID):Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
				if(entry != null) {result.Add(entry);}

				result.AddRange(ReferencedExecutableObjects);
				return result;
			}
		}

		[XmlIgnore()] internal sealed override SysEntry ParentObjectInternal
		{
			get
			{
				return (_parentColumnID == 0)?Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID):Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID, _parentColumnID);
			}
		}

		[XmlIgnore()] public override int ObjectMajorId {get{return _objectID;}}
		[XmlIgnore()] public override int ObjectMinorId {get{return 0;}}
		[XmlIgnore()] public override string ObjectName {get{return _name;}}
		[XmlIgnore()] public override int ParentObjectMajorId {get{return _parentObjectID;}}
		[XmlIgnore()] public override int ObjectSchemaId {get{return _schemaID;}}
		[XmlIgnore()] public override int ObjectPrincipalId {get{return _principalID;}}
		[XmlIgnore()] public override DatabaseObjectClass ObjectClass {get{return DatabaseObjectClass.ObjectOrColumn;}}
		[XmlIgnore()] public override DatabaseObjectSubClass ObjectSubClass {get{return DatabaseObjectSubClass.DefaultConstraint;}}
		[XmlIgnore()] public override DatabaseServerVersion MinimumCompatibilityLevel {get{return DatabaseServerVersion.SqlServer2000;}}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		[XmlIgnore()] public override bool RequiresDependencyChecking {get{return true;}}
		[XmlIgnore()] public override string RepresentativeNoun {get{return "Default Constraint";}}
		[XmlIgnore()] public override string RepresentativePlural {get{return "Default Constraints";}}
		[XmlIgnore()] public override Image Icon {get{return Properties.Resources.SysDefaultConstraint;}}
		[XmlIgnore()] public override bool IsComparable {get{return (_isTableConstraint && ParentObject != null && ParentObject.IsComparable);}}
		[XmlIgnore()] public override bool HasOwner {get{return true;}}
		[XmlIgnore()] public override bool IsSchemaScoped {get{return true;}}

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			return Script(generationType, options, serverVersion, false);
		}

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation)
		{
			if(options == null) {throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");}
			StringBuilder outputBuilder = new StringBuilder(256);
			List<ScriptGenerationWarning> outputWarnings = new List<ScriptGenerationWarning>(0);
			List<string> outputScripts = new List<string>();

			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					outputScripts.Add(DropScript());
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					SysTable parentTable = ParentTable;
					if(parentTable != null)
					{
						if(!forInlineTableCreation)
						{
							outputBuilder.Append("ALTER TABLE ");
							outputBuilder.AppendLine(parentTable.ObjectQualifiedName);
							outputBuilder.Append("ADD ");
						}

						if(!options.AllowSystemNamedConstraints || !_isSystemNamed)
						{
							outputBuilder.Append("CONSTRAINT ");
							outputBuilder.AppendLine(_name.DelimitSqlIdentifier());
						}
						else {outputBuilder.AppendLine();}

						outputBuilder.Append("DEFAULT (");
						outputBuilder.Append(_definition.RemoveEqualisedBrackets(false));
						outputBuilder.Append(")");

						if(!forInlineTableCreation)
						{
							outputBuilder.AppendLine();
							outputBuilder.Append("FOR ");
							outputBuilder.Append(Container.GetColumnName(_parentObjectID, _parentColumnID).DelimitSqlIdentifier());
						}
						if(!forInlineTableCreation) {outputBuilder.Append(";");}
						outputScripts.Add(outputBuilder.ToString());
					}
					break;
			}
			return new ScriptStorage(outputScripts, outputWarnings, this, serverVersion, generationType);
		}
	#endregion

	#region ISqlSupport Members
		public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
		{
			StringBuilder result = new StringBuilder(128);
			//SQLServerRelicFixer: Use the sysobjects table if the database server is pre 2005 (version 9)
			if(serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				result.Append("SELECT * FROM [sysobjects] ");
				result.Append("WHERE ");
				result.Append("[id] = OBJECT_ID(N'");
				result.Append(ObjectQualifiedName.EscapeSqlQuotes());
				result.Append("')");
				result.Append(" AND OBJECTPROPERTY([id], 'IsDefaultCnst') = 1");
			}
			else
			{
				result.Append("SELECT * FROM [sys].[default_constraints] ");
				result.Append("WHERE ");
				result.Append("[object_id] = OBJECT_ID(N'");
				result.Append(ObjectQualifiedName.EscapeSqlQuotes());
				result.Append("')");
				result.Append(" AND OBJECTPROPERTY([object_id], 'IsDefaultCnst') = 1");
			}

			return result.ToString();
		}
	#endregion

	#region Ambilocal Members
		[XmlIgnore()] public override DatabaseServerVersion CompatibilityLevel {get{return DatabaseServerVersion.SqlServer2000;}}
	#endregion
	}
}
