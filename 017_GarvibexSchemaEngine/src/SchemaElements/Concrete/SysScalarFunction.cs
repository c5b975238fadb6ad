using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Attributes;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Schema element representing a single database object.
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public class SysScalarFunction : SysDefinableObject, IProgrammableObject, IResolvableTarget
	{
		#region Field Definitions

		private int _objectID;
		private int _principalID;
		private int _schemaID;
		private bool _usesAnsiNulls;
		private bool _usesQuotedIdentifier;
		private bool _isSchemaBound;
		private bool _isRecompiled;
		private bool _nullOnNullInput;
		private int _executeAsPrincipalID;
		private bool _isUserFunction;

		#endregion Field Definitions

		#region Private Fields

		private string _name = string.Empty;
		private CompressibleString _definition = string.Empty;

		#endregion Private Fields

		#region Public Properties

		/// <summary>
		/// Returns all the parameters specified for this database object.
		/// </summary>
		[XmlIgnore()]
		public IEnumerable<SysParameter> Parameters
		{
			get { return Container.GetParametersForObject(this); }
		}

		/// <summary>
		/// Returns a value indicating whether the parameter list for this object
		/// requires brackets.
		/// </summary>
		[XmlIgnore()]
		public bool ParameterListRequiresBrackets
		{
			get { return true; }
		}

		/// <summary>
		/// Gets a value indicating whether this database entry requires ANSI null and
		/// quoted identifier settings before it can be executed or scripted 
		/// successfully.
		/// </summary>
		/// <remarks>
		/// The default behaviour of the engine is to return a value of false. Deriving 
		/// classes should override this when the object requires the settings.
		/// </remarks>
		/// <value>
		/// A boolean value indicating whether settings are required; true means the
		/// settings are required, false means they aren't.
		/// </value>
		[XmlIgnore()]
		public override bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get { return true; }
		}

		#endregion Public Properties

		#region Protected Properties

		/// <summary>
		/// Gets the keyword used to create the database object.
		/// </summary>
		[XmlIgnore()]
		public override string CreateClause
		{
			get { return "FUNCTION"; }
		}

		#endregion Protected Properties

		#region Factory

        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
		{
			return new SysScalarFunctionSynonym(resolvableObject, this);
		}

		#endregion Factory

		#region Public Field Accessors

		/// <summary>
		/// Name representing a function in a database, as specified in CREATE FUNCTION.
		/// </summary>
		public override string Name
		{
			get { return _name; }
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// ID of the object. Is unique within a database.
		/// </summary>
		public override int ObjectId
		{
			get { return _objectID; }
			set
			{
				_objectID = value;
			}
		}

		/// <summary>
		/// ID of the database user, or application role that is the owner of the
		/// object. This is distinct from the object schema, and is not specified in
		/// CREATE <object type>.
		/// </summary>
		public override int PrincipalId
		{
			get { return _principalID; }
			set
			{
				_principalID = value;
			}
		}

		/// <summary>
		/// ID of the schema that contains the object.
		/// </summary>
		public override int SchemaId
		{
			get { return _schemaID; }
			set
			{
				_schemaID = value;
			}
		}

		/// <summary>
		/// Contains the DDL definition of the database object.
		/// </summary>
		public override string Definition
		{
			get { return _definition; }
			set
			{
				_definition = value;
			}
		}

		/// <summary>
		/// Indicates whether SET ANSI_NULLS {ON | OFF} was set when the object was
		/// created.
		/// </summary>
		public override bool UsesAnsiNulls
		{
			get { return _usesAnsiNulls; }
			set
			{
				_usesAnsiNulls = value;
			}
		}

		/// <summary>
		/// Returns 1 if SET QUOTED_IDENTIFIER {ON | OFF} was set when the object was
		/// created, else 0.
		/// </summary>
		public override bool UsesQuotedIdentifier
		{
			get { return _usesQuotedIdentifier; }
			set
			{
				_usesQuotedIdentifier = value;
			}
		}

		/// <summary>
		/// Returns 1 if SCHEMABINDING was specified when the object was created,
		/// else 0.
		/// </summary>
		public override bool IsSchemaBound
		{
			get { return _isSchemaBound; }
			set
			{
				_isSchemaBound = value;
			}
		}

		/// <summary>
		/// Returns 1 if the WITH RECOMPILE clause was specified when you created the
		/// object, else 0.
		/// </summary>
		public bool IsRecompiled
		{
			get { return _isRecompiled; }
			set
			{
				_isRecompiled = value;
			}
		}

		/// <summary>
		/// Returns 1 if the RETURNS NULL ON NULL INPUT or CALLED 
		/// ON NULL INPUT clause was specified when the function was created, 
		/// returns 0 if neither clause was specified.
		/// </summary>
		public bool NullOnNullInput
		{
			get { return _nullOnNullInput; }
			set
			{
				_nullOnNullInput = value;
			}
		}

		/// <summary>
		/// Returns the identifying number of the database user, or application role 
		/// specified in the EXECUTE AS clause.
		/// </summary>
		public int ExecuteAsPrincipalID
		{
			get { return _executeAsPrincipalID; }
			set
			{
				_executeAsPrincipalID = value;
			}
		}

		/// <summary>
		/// Returns Zero if returns input parameter(s)
		/// Returns 1 for user function
		/// </summary>
		public bool IsUserFunction
		{
			get { return _isUserFunction; }
			set
			{
				_isUserFunction = value;
			}
		}

		#endregion Public Field Accessors

		#region Constructors

		public SysScalarFunction()
		{
		}

		public SysScalarFunction(SysScalarFunction SourceObject)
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

		private SysScalarFunction(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		#endregion Constructors

		#region Schema Base Implementation

		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}

			if (!dataReader.IsDBNull(1))
			{
				_objectID = dataReader.GetInt32(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				_principalID = dataReader.GetInt32(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				_schemaID = dataReader.GetInt32(3);
			}

			if (!dataReader.IsDBNull(4))
			{
				_definition = dataReader.GetString(4);
			}

			if (!dataReader.IsDBNull(5))
			{
				_usesAnsiNulls = dataReader.GetBoolean(5);
			}

			if (!dataReader.IsDBNull(6))
			{
				_usesQuotedIdentifier = dataReader.GetBoolean(6);
			}

			if (!dataReader.IsDBNull(7))
			{
				_isSchemaBound = dataReader.GetBoolean(7);
			}

			if (!dataReader.IsDBNull(8))
			{
				_isRecompiled = dataReader.GetBoolean(8);
			}

			if (!dataReader.IsDBNull(9))
			{
				_nullOnNullInput = dataReader.GetBoolean(9);
			}

			if (!dataReader.IsDBNull(10))
			{
				_executeAsPrincipalID = dataReader.GetInt32(10);
			}

			if (!dataReader.IsDBNull(11))
			{
				_isUserFunction = dataReader.GetBoolean(11);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options,
            IList<SchemaDifference> additionalDifferences,
			out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysScalarFunction))
			{
				differenceFields = null;
				return false;
			}

			SysScalarFunction obj = entry as SysScalarFunction;
			List<SchemaDifferenceField> fieldList = null;
			bool returnValue = true;

			if (!options.IgnoreObjectPrincipals)
			{
				string thisPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string otherPrincipalName = obj.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, obj._principalID);
				if (!ComparisonHelper.CompareString(thisPrincipalName, otherPrincipalName, options.UseCaseSensitiveMatching))
				{
					if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
					fieldList.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName, otherPrincipalName, FieldDifferenceType.MainEntry));
					returnValue = false;
				}
			}

			string thisSchemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			string otherSchemaName = obj.Container.GetClassedObjectName(DatabaseObjectClass.Schema, obj._schemaID);
			if (!ComparisonHelper.CompareString(thisSchemaName, otherSchemaName, options.UseCaseSensitiveMatching))
			{
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchemaName, otherSchemaName, FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (ComparisonHelper.CompareText(_definition, obj._definition, options, false, this, obj))
			{
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("Definition", "definition", _definition, obj._definition, FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreAnsiNulls && _usesAnsiNulls != obj._usesAnsiNulls)
            {
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", _usesAnsiNulls.ToString(), obj._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreQuotedIdentifier && _usesQuotedIdentifier != obj._usesQuotedIdentifier)
            {
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier", _usesQuotedIdentifier.ToString(), obj._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreSchemaBinding && _isSchemaBound != obj._isSchemaBound)
            {
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", _isSchemaBound.ToString(), obj._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreWithRecompile && _isRecompiled != obj._isRecompiled)
            {
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled", _isRecompiled.ToString(), obj._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreNullOnNullInput && _nullOnNullInput != obj._nullOnNullInput)
            {
				if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
				fieldList.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), obj._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
				returnValue = false;
			}

			if (!options.IgnoreObjectExecuteAsPrincipals)
			{
				string thisExecuteAsPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				string otherExecuteAsPrincipalName = obj.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, obj._executeAsPrincipalID);
				if (!ComparisonHelper.CompareString(thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, options.UseCaseSensitiveMatching))
				{
					if (fieldList == null) { fieldList = new List<SchemaDifferenceField>(); }
					fieldList.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, FieldDifferenceType.MainEntry));
					returnValue = false;
				}
			}

			differenceFields = fieldList;
			return returnValue;
		}

		#endregion Schema Base Implementation

		#region SysEntry Implementation

		/// <summary>
		/// Compiles a list of all referenced objects.
		/// </summary>
		/// <remarks>
		/// This function returns null for those objects that cannot have 
		/// references.  Objects returning zero references may have callers
		/// that return null.
		/// </remarks>
		[XmlIgnore()]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> returnValue = new List<SysEntry>();

				SysEntry entry;

				entry = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (entry != null)
				{
					returnValue.Add(entry);
				}

				entry = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (entry != null)
				{
					returnValue.Add(entry);
				}

				entry = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if (entry != null)
				{
					returnValue.Add(entry);
				}

				// walk executable code blocks
				returnValue.AddRange(ReferencedExecutableObjects);

				// walk programmable blocks
				returnValue.AddRange(ProgrammableObjectExtender.ReferencedObjects(this));

				return returnValue;
			}
		}

		/// <summary>
		/// This internal method finds the belonging object and returns as a generic object. 
		/// This is used for internal comparison only (despite the public access).
		/// </summary>
		[XmlIgnore()]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
			}
		}

		/// <summary>
		/// Query-speed optimised. Gets the major ID of this database object.
		/// </summary>
		/// <remarks>
		/// Different schema objects have different semantics for ID. Refer to the 
		/// relevant property for more detail (eg RowID for rows).
		/// </remarks>
		[XmlIgnore()]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		/// <summary>
		/// Query-speed optimised. Gets the minor ID of this database object.
		/// </summary>
		/// <remarks>
		/// Different schema objects have different semantics for ID. Refer to the 
		/// relevant property for more detail (eg RowID for rows).
		/// </remarks>
		[XmlIgnore()]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		[XmlIgnore()]
		public override string ObjectName
		{
			get { return _name; }
		}

		/// <summary>
		/// Query-speed optimised. Gets the major ID of the parent database object.
		/// </summary>
		/// <remarks>
		/// Different schema objects have different semantics for ID. Refer to the 
		/// relevant property for more detail (eg RowID for rows).
		/// </remarks>
		[XmlIgnore()]
		public override int ParentObjectMajorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Gets the ID of the schema the object belongs to.
		/// </summary>
		[XmlIgnore()]
		public override int ObjectSchemaId
		{
			get { return _schemaID; }
		}

		/// <summary>
		/// Gets the principal ID of the object.
		/// </summary>
		[XmlIgnore()]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}
		/// <summary>
		/// This class contains all database objects except for those that
		/// have inline columns.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		[XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.ScalarFunction; }
		}

		/// <summary>
		/// Returns the lowest version of SQL Server that this schema element is 
		/// compatible with.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return !ContainsFullTextIndexReference;
		}

		/// <summary>
		/// Gets a value indicating whether dependency checking (ie. synchronisation) is
		/// required for this database entry.
		/// </summary>
		[XmlIgnore()]
		public override bool RequiresDependencyChecking
		{
			get { return true; }
		}

		/// <summary>
		/// Gets a short, non-technical noun to represent a single database object of the type 
		/// represented by the instanced SysEntry.
		/// </summary>
		/// <returns>
		/// If the overridden method returns a non-null/non-zero string, it is used in messages.
		/// Selected examples (more exist) are:
		/// Stored Procedure, User Defined Type, Partition Scheme, Table, Primary Key...
		/// </returns>
		[XmlIgnore()]
		public override string RepresentativeNoun
		{
			get { return "Scalar Function"; }
		}

		[XmlIgnore()]
		public override string RepresentativePlural
		{
			get { return "Scalar Functions"; }
		}

		[XmlIgnore()]
		public override System.Drawing.Image Icon
		{
			get { return Resources.SysScalarFunction; }
		}

		/// <summary>
		/// Gets a value indicating whether this database entry is comparable. Some built
		/// in database objects are uncomparable, as they cannot be changed by the user.
		/// They should still appear in finished SQL scripts when missing, but not create
		/// superfluous entries in the upgrade log when found to be different.
		/// </summary>
		/// <remarks>
		/// The default behaviour of the engine is to return true. Deriving classes should
		/// override this when the object is built in (eg the PUBLIC database role).
		/// </remarks>
		[XmlIgnore()]
		public override bool IsComparable
		{
			get { return _isUserFunction; }
		}

		/// <summary>
		/// Indicates whether this database object has a database user or application role as 
		/// its owner, or a built in database principal.  If this is false, the owner is one of
		/// sa, INFORMATION_SCHEMA or sys.
		/// </summary>
		[XmlIgnore()]
		public override bool HasOwner
		{
			get { return true; }
		}

		/// <summary>
		/// Indicates whether this database object is a database scoped object 
		/// (returns false) or a schema scoped object (returns true).
		/// </summary>
		[XmlIgnore()]
		public override bool IsSchemaScoped
		{
			get { return true; }
		}

		/// <summary>
		/// Gets the SQL code to check for the existance of the element in the database.
		/// </summary>
		/// <returns>
		/// A string containing the required SQL code. If null is returned, no check is 
		/// performed.
		/// </returns>
		/// <remarks>
		/// 	<para>
		/// The following special tags can be embedded in the string. They are replaced in 
		/// the routine that builds the final item, when the target handler is known.
		/// <br /><c>{DB}</c> - replaced with the name of the target database.
		/// <br /><c>{SCHEMA}</c> - replaced with the schema of the object.
		/// <br /><c>{INDEX}</c> - replaced with the name of the object's index.
		/// <br /><c>{OBJ}</c> - replaced with the object.
		/// </para>
		/// </remarks>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder returnValue = new StringBuilder(128);

			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				returnValue.Append("SELECT * FROM [sysobjects] ");
				returnValue.Append("WHERE ");
				returnValue.Append("[id] = OBJECT_ID(N'");
				returnValue.Append(ObjectQualifiedName.EscapeSqlQuotes());
				returnValue.Append("')");
				returnValue.Append(" AND OBJECTPROPERTY([id], 'IsScalarFunction') = 1");
			}
			else
			{
				returnValue.Append("SELECT * FROM [sys].[objects] ");
				returnValue.Append("WHERE ");
				returnValue.Append("[object_id] = OBJECT_ID(N'");
				returnValue.Append(ObjectQualifiedName.EscapeSqlQuotes());
				returnValue.Append("')");
				returnValue.Append(" AND OBJECTPROPERTY([object_id], 'IsScalarFunction') = 1");
			}
			return returnValue.ToString();
		}

		/// <summary>
		/// Gets the lowest version of SQL Server that this database entry is compatible 
		/// with.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
                DatabaseServerVersion currentVersion = DatabaseServerVersion.SqlServer2000;

				foreach (SysParameter param in Parameters)
				{
                    DatabaseServerVersion paramVersion = ComparisonHelper.GetVersionForType(param.UserTypeID, Container);

					if (VersionHelper.IsHigherThan(paramVersion, currentVersion))
					{
						currentVersion = paramVersion;
					}
				}

				return currentVersion;
			}
		}

		#endregion SysEntry Implementation
	}

	/// <summary>
	/// This class implements a scalar function synonym.
	/// </summary>
	public sealed class SysScalarFunctionSynonym : SysScalarFunction, IResolvedObject
	{
        private readonly IResolvableObject _resolvableObject;

		private readonly SysEntry _baseObject;

        public SysScalarFunctionSynonym(IResolvableObject resolvableObject, SysScalarFunction baseObject)
			: base(baseObject)
		{
			_baseObject = baseObject;
			_resolvableObject = resolvableObject;
		}

		/// <summary>
		/// Returns a value indicating the subclass of this database object.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
            get { return DatabaseObjectSubClass.ResolvedScalarFunction; }
		}

		[XmlIgnore()]
		public override System.Drawing.Image Icon
		{
			get { return Resources.SysScalarFunctionSynonym; }
		}

		[XmlIgnore()]
		public override int ObjectSchemaId
		{
			get { return _resolvableObject.ObjectSchemaId; }
		}

		[XmlIgnore()]
		public override int ObjectPrincipalId
		{
			get { return _resolvableObject.ObjectPrincipalId; }
		}

		[XmlIgnore()]
		public override string ObjectName
		{
			get { return _resolvableObject.ObjectName; }
		}

		[XmlIgnore()]
		public IResolvableObject ResolvableObject
		{
			get { return _resolvableObject; }
		}

		[XmlIgnore()]
		public SysEntry BaseObject
		{
			get { return _baseObject; }
		}

		[XmlIgnore()]
		public string BaseObjectName
		{
			get { return _resolvableObject.BaseObjectName; }
		}
	}
}
