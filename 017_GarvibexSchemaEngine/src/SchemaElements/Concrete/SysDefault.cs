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
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator","1")] public sealed class SysDefault : SysDefinableObject
	{
	#region Declarations
		//Table Columns
		string _name = string.Empty;
		int _objectID;
		int _principalID;
		int _schemaID;
		string _definition = string.Empty;
		bool _isUserDefault;
	#endregion

	#region Properties
		public override AlterGenerationSupport SupportsAlter
		{
			get {return AlterGenerationSupport.NotSupported;}
		}
		[XmlIgnore()] public override bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get{return false;}
		}
		public override bool UsesAnsiNulls
		{
			get{return false;}
			set{}
		}
		public override bool UsesQuotedIdentifier
		{
			get{return false;}
			set{}
		}
		public override bool IsSchemaBound
		{
			get{return false;}
			set{}
		}
		[XmlIgnore()] public override string CreateClause
		{
			get{return "DEFAULT";}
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

	#region SysDefinableObject Properties
		public override string Definition
		{
			get{return _definition;}
			set{_definition = value;}
		}
	#endregion

	#region AccessControl Properties
		public bool IsUserDefault
		{
			get{return _isUserDefault;}
			set{_isUserDefault = value;}
		}
	#endregion

	#region Constructors
		///<summary>Initializes a new instance of the SysDefault class.</summary>
		public SysDefault() {}

		///<summary>Initializes a new instance of the SysDefault class, a copy of an existing instance.</summary>
		public SysDefault(SysDefault SourceObject)
		{
			this.Container = SourceObject.Container;
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectId;
			this._principalID = SourceObject.PrincipalId;
			this._schemaID = SourceObject.SchemaId;
			this._definition = SourceObject.Definition;
			this._isUserDefault = SourceObject.IsUserDefault;
		}

		///<summary>Initializes a new instance of the SysDefault class using an open IDataReader.</summary>
		private SysDefault(IDataReader DataReader) {FromDataReader(DataReader);}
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

			//Handle optional fields
			if(!dataReader.IsDBNull(4)){_definition = dataReader.GetString(4);}
			if(!dataReader.IsDBNull(5)) {_isUserDefault = dataReader.GetBoolean(5);}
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
			if(!(entry is SysDefault))
			{
				differenceFields = null;
				return false;
			}

			SysDefault evaluationTarget = entry as SysDefault;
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

				result.AddRange(ReferencedExecutableObjects);
				return result;
			}
		}

		[XmlIgnore()] internal sealed override SysEntry ParentObjectInternal {get{return null;}}
		[XmlIgnore()] public override int ObjectMajorId {get{return _objectID;}}
		[XmlIgnore()] public override int ObjectMinorId {get{return 0;}}
		[XmlIgnore()] public override string ObjectName {get{return _name;}}
		[XmlIgnore()] public override int ParentObjectMajorId {get{return 0;}}
		[XmlIgnore()] public override int ObjectSchemaId {get{return _schemaID;}}
		[XmlIgnore()] public override int ObjectPrincipalId {get{return _principalID;}}
		[XmlIgnore()] public override DatabaseObjectClass ObjectClass {get{return DatabaseObjectClass.ObjectOrColumn;}}
		[XmlIgnore()] public override DatabaseObjectSubClass ObjectSubClass {get{return DatabaseObjectSubClass.Default;}}
		[XmlIgnore()] public override DatabaseServerVersion MinimumCompatibilityLevel {get{return DatabaseServerVersion.SqlServer2000;}}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		[XmlIgnore()] public override bool RequiresDependencyChecking {get{return true;}}
		[XmlIgnore()] public sealed override string RepresentativeNoun {get{return "Standalone Default";}}
		[XmlIgnore()] public sealed override string RepresentativePlural {get{return "Standalone Defaults";}}
		[XmlIgnore()] public sealed override Image Icon {get{return Properties.Resources.SysDefault;}}
		[XmlIgnore()] public override bool IsComparable {get{return _isUserDefault;}}
		[XmlIgnore()] public override bool HasOwner {get{return true;}}
		[XmlIgnore()] public override bool IsSchemaScoped {get{return true;}}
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
				result.Append("[name] = '");
				result.Append(_name.EscapeSqlQuotes());
				result.Append("'");
				result.Append(" AND OBJECTPROPERTY([id], 'IsDefault') = 1");
			}
			else
			{
				result.Append("SELECT * FROM [sys].[objects] ");
				result.Append("WHERE ");
				result.Append("[name] = '");
				result.Append(_name.EscapeSqlQuotes());
				result.Append("'");
				result.Append(" AND OBJECTPROPERTY([object_id], 'IsDefault') = 1");
			}

			return result.ToString();
		}
	#endregion

	#region Ambilocal Members
		[XmlIgnore()] public override DatabaseServerVersion CompatibilityLevel {get{return DatabaseServerVersion.SqlServer2000;}}
	#endregion
	}
}
