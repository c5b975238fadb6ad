namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	using System.Data;
	using System.Text;
	using System.CodeDom.Compiler;
	using System.Xml.Serialization;
	using System.Collections.Generic;
	using System.ComponentModel;
	using Garvibex.SchemaEngine.Configuration;
	using Garvibex.SchemaEngine.Enumerations;
	using Garvibex.SchemaEngine.SchemaElements;
	using Garvibex.SchemaEngine.Interfaces;
	using Garvibex.SchemaEngine.Interfaces.Extenders;
	using GarbeNix.Common.Helper;
	using GarbeNix.Common.Sql;
	using Garvibex.SchemaEngine.Comparison;
	using Garvibex.SchemaEngine.Properties;
	using System.Drawing;
	using System.Linq;
	
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public class SysTableFunction : SysDefinableObject, ITabularObject, IProgrammableObject, IConstrainableObject, IResolvableTarget
	{
		[XmlIgnore]
		public IEnumerable<SysColumn> Columns
		{
			get
			{
				return Container.GetColumnsForObject(this);
			}
		}

		[XmlIgnore]
		public IEnumerable<SysParameter> Parameters
		{
			get
			{
				return Container.GetParametersForObject(this);
			}
		}
		
		[XmlIgnore]
		public bool ParameterListRequiresBrackets
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public IEnumerable<SysConstraint> Constraints
		{
			get
			{
				return Container.GetChildObjects(_objectID, false, false).OfType<SysConstraint>();
			}
		}
		
		// Private members
		private string _name = string.Empty;
		private int _objectID;
		private int _principalID;
		private int _schemaID;
		private CompressibleString _definition = string.Empty;
		private bool _usesAnsiNulls;
		private bool _usesQuotedIdentifier;
		private bool _isSchemaBound;
		private bool _isRecompiled;
		private bool _nullOnNullInput;
		private int _executeAsPrincipalID;
		private bool _isUserFunction;
		
		public SysTableFunction() { }

		public SysTableFunction(SysTableFunction SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_objectID = SourceObject.ObjectId;
			_principalID = SourceObject.PrincipalId;
			_schemaID = SourceObject.SchemaId;
			_definition = SourceObject.Definition;
			_usesAnsiNulls = SourceObject.UsesAnsiNulls;
			_usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
			_isSchemaBound = SourceObject.IsSchemaBound;
			_isRecompiled = SourceObject.IsRecompiled;
			_nullOnNullInput = SourceObject.NullOnNullInput;
			_executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
			_isUserFunction = SourceObject.IsUserFunction;
		}
		
		private SysTableFunction(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		
		public override bool FromDataReader(IDataReader dataReader)
		{
			if(!dataReader.IsDBNull(0))
				_name = dataReader.GetString(0);
			if(!dataReader.IsDBNull(1))
				_objectID = dataReader.GetInt32(1);
			if(!dataReader.IsDBNull(2))
				_principalID = dataReader.GetInt32(2);
			if(!dataReader.IsDBNull(3))
				_schemaID = dataReader.GetInt32(3);
			if(!dataReader.IsDBNull(4))
				_definition = dataReader.GetString(4);
			if(!dataReader.IsDBNull(5))
				_usesAnsiNulls = dataReader.GetBoolean(5);
			if(!dataReader.IsDBNull(6))
				_usesQuotedIdentifier = dataReader.GetBoolean(6);
			if(!dataReader.IsDBNull(7))
				_isSchemaBound = dataReader.GetBoolean(7);
			if(!dataReader.IsDBNull(8))
				_isRecompiled = dataReader.GetBoolean(8);
			if(!dataReader.IsDBNull(9))
				_nullOnNullInput = dataReader.GetBoolean(9);
			if(!dataReader.IsDBNull(10))
				_executeAsPrincipalID = dataReader.GetInt32(10);
			if(!dataReader.IsDBNull(11))
				_isUserFunction = dataReader.GetBoolean(11);
				
			return !(dataReader.Read());
		}
		
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysTableFunction))
			{
				differenceFields = null;
				return false;
			}
			SysTableFunction objectToCompare = (SysTableFunction)entry;
			List<SchemaDifferenceField> differences = null;
			bool stillMatches = true;
			if(!options.IgnoreObjectPrincipals)
			{
				string thisPrincipalName = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string otherPrincipalName = objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, objectToCompare._principalID);
				if(!ComparisonHelper.CompareString(thisPrincipalName, otherPrincipalName, options.UseCaseSensitiveMatching))
				{
					if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id",thisPrincipalName,otherPrincipalName, FieldDifferenceType.MainEntry));
					stillMatches = false;
				}
			}
			
			string thisSchemaName = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			string otherSchemaName = objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.Schema, objectToCompare._schemaID);
			if(!ComparisonHelper.CompareString(thisSchemaName, otherSchemaName, options.UseCaseSensitiveMatching))
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("SchemaID", "schema_id",thisSchemaName,otherSchemaName, FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			if(ComparisonHelper.CompareText(_definition, objectToCompare._definition, options, false, this, objectToCompare))
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("Definition", "definition",_definition,objectToCompare._definition, FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			
			if(!options.IgnoreAnsiNulls  && _usesAnsiNulls != objectToCompare._usesAnsiNulls)
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls",_usesAnsiNulls.ToString(), objectToCompare._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			
			if(!options.IgnoreQuotedIdentifier  && _usesQuotedIdentifier != objectToCompare._usesQuotedIdentifier)
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier",_usesQuotedIdentifier.ToString(), objectToCompare._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			
			if(!options.IgnoreSchemaBinding  && _isSchemaBound != objectToCompare._isSchemaBound)
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound",_isSchemaBound.ToString(), objectToCompare._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			
			if(!options.IgnoreWithRecompile  && _isRecompiled != objectToCompare._isRecompiled)
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled",_isRecompiled.ToString(), objectToCompare._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			
			if(!options.IgnoreNullOnNullInput  && _nullOnNullInput != objectToCompare._nullOnNullInput)
			{
				if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input",_nullOnNullInput.ToString(), objectToCompare._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
				stillMatches = false;
			}
			if(!options.IgnoreObjectExecuteAsPrincipals)
			{
				string thisExecuteAsPrincipalName = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				string otherExecuteAsPrincipalName = objectToCompare.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, objectToCompare._executeAsPrincipalID);
				if(!ComparisonHelper.CompareString(thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, options.UseCaseSensitiveMatching))
				{
					if(differences == null)		differences = new List<SchemaDifferenceField>();	differences.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id",thisExecuteAsPrincipalName,otherExecuteAsPrincipalName, FieldDifferenceType.MainEntry));
					stillMatches = false;
				}
			}
			
			differenceFields = differences;
			return stillMatches;
		}
		
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> result = new List<SysEntry>();
				SysEntry principal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if(principal != null)
					result.Add(principal);
				SysEntry schemaObject = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if(schemaObject != null)
					result.Add(schemaObject);
				SysEntry executeAsPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if(executeAsPrincipal != null)
					result.Add(executeAsPrincipal);
				result.AddRange(ReferencedExecutableObjects);
				result.AddRange(TabularObjectExtender.ReferencedObjects(this));
				result.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));
				return result;
			}
		}
	
		[Localizable(false)]
		[XmlIgnore]
		public override string CreateClause
		{
			get
			{
				return "FUNCTION";
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return base.Container.GetClassedObject(DatabaseObjectClass.Schema,	_schemaID);
			}
		}

		public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
		{
			return new SysTableFunctionSynonym(resolvableObject, this);
		}
	
		/// <summary>
		/// The Name of this Table Function in the instance of SQL Server it was sourced from.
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

		public override int ObjectId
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

		public override int PrincipalId
		{
			get
			{
				return _principalID;
			}
			set
			{
				_principalID = value;
			}
		}

		public override int SchemaId
		{
			get
			{
				return _schemaID;
			}
			set
			{
				_schemaID = value;
			}
		}

		public override string Definition
		{
			get
			{
				return _definition;
			}
			set
			{
				_definition = value;
			}
		}

		public override bool UsesAnsiNulls
		{
			get
			{
				return _usesAnsiNulls;
			}
			set
			{
				_usesAnsiNulls = value;
			}
		}

		public override bool UsesQuotedIdentifier
		{
			get
			{
				return _usesQuotedIdentifier;
			}
			set
			{
				_usesQuotedIdentifier = value;
			}
		}

		public override bool IsSchemaBound
		{
			get
			{
				return _isSchemaBound;
			}
			set
			{
				_isSchemaBound = value;
			}
		}

		public bool IsRecompiled
		{
			get
			{
				return _isRecompiled;
			}
			set
			{
				_isRecompiled = value;
			}
		}

		public bool NullOnNullInput
		{
			get
			{
				return _nullOnNullInput;
			}
			set
			{
				_nullOnNullInput = value;
			}
		}

		public int ExecuteAsPrincipalID
		{
			get
			{
				return _executeAsPrincipalID;
			}
			set
			{
				_executeAsPrincipalID = value;
			}
		}

		public bool IsUserFunction
		{
			get
			{
				return _isUserFunction;
			}
			set
			{
				_isUserFunction = value;
			}
		}

		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return _objectID;
			}
		}
		
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		
		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}
		
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return _schemaID;
			}
		}
		
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return _principalID;
			}
		}
		
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.TableFunction;
			}
		}

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return !ContainsFullTextIndexReference;
		}

		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Table Function";
			}
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Table Functions";
			}
		}
		
		[XmlIgnore]
		public override bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get { return true; }
		}

		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return Garvibex.SchemaEngine.Properties.Resources.SysTableFunction;
			}
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return _isUserFunction;
			}
		} 
		
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return true;
			}
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sb = new StringBuilder(128);
			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sb.Append("SELECT * FROM [sysobjects] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
				sb.Append(" AND OBJECTPROPERTY([id], 'IsTableFunction') = 1");
			}
			else
			{
				sb.Append("SELECT * FROM [sys].[objects] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
				sb.Append(" AND OBJECTPROPERTY([object_id], 'IsTableFunction') = 1");
			}
			return sb.ToString();
		}

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				DatabaseServerVersion version = DatabaseServerVersion.SqlServer2000;
				foreach (SysParameter parameter in Parameters)
				{
					DatabaseServerVersion otherVersion = ComparisonHelper.GetVersionForType(parameter.UserTypeID, this.Container);
					if (otherVersion.IsHigherThan(version))
						version = otherVersion;
				}
				return version;
			}
		}
	}

	/// <summary>
	/// A TableFunction synonym is a synonym resolution of an object.
	/// </summary>
	public sealed class SysTableFunctionSynonym : SysTableFunction, IResolvedObject
	{
		private readonly IResolvableObject _resolvableObject;
		private readonly SysEntry _baseObject;

		public SysTableFunctionSynonym(IResolvableObject resolvableObject, SysTableFunction baseObject)
			: base(baseObject)
		{
			_baseObject = baseObject;
			_resolvableObject = resolvableObject;
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.ResolvedTableFunction;
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysTableFunctionSynonym;
			}
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return _resolvableObject.ObjectSchemaId;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return _resolvableObject.ObjectPrincipalId;
			}
		}

		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _resolvableObject.ObjectName;
			}
		}

		[XmlIgnore]
		public IResolvableObject ResolvableObject
		{
			get { return _resolvableObject; }
		}

		[XmlIgnore]
		public SysEntry BaseObject
		{
			get { return _baseObject; }
		}

		[XmlIgnore]
		public string BaseObjectName
		{
			get { return _resolvableObject.BaseObjectName; }
		}
	}
}
