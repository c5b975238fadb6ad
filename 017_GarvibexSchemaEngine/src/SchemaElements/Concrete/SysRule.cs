using System;
using System.Text;
using System.Data;
using System.Xml.Serialization;
using System.Collections.Generic;
using GarbeNix.Common;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysRule
		: SysDefinableObject
	{

		#region Members

		#region MemberData

		/// <summary>
		/// This member holds the value of the Name field.
		/// </summary>
		private string _name = string.Empty;

		/// <summary>
		/// This member holds the value of the ObjectID field.
		/// </summary>
		private int _objectID;

		/// <summary>
		/// This member holds the value of the PrincipalID field.
		/// </summary>
		private int _principalID;

		/// <summary>
		/// This member holds the value of the SchemaID field.
		/// </summary>
		private int _schemaID;

		/// <summary>
		/// This member holds the value of the Definition field.
		/// </summary>
		private string _definition = string.Empty;

		/// <summary>
		/// This member holds the value of the IsUserRule field.
		/// </summary>
		private bool _isUserRule;
		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the value of the Name field.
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

		/// <summary>
		/// Gets or sets the value of the ObjectID field.
		/// </summary>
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

		/// <summary>
		/// Gets or sets the value of the PrincipalID field.
		/// </summary>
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

		/// <summary>
		/// Gets or sets the value of the SchemaID field.
		/// </summary>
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

		/// <summary>
		/// Gets or sets the value of the Definition field.
		/// </summary>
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

		/// <summary>
		/// Gets or sets the value of the IsUserRule field.
		/// </summary>
		public bool IsUserRule
		{
			get
			{
				return _isUserRule;
			}
			set
			{
				_isUserRule = value;
			}
		}
		#endregion

		#endregion

		#region Constructors


		/// <summary>
		/// Initializes a new instance of the <see cref="SysRule" /> class.
		/// </summary>
		public SysRule ()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysRule" /> class.
		/// </summary>
		/// <param name="SourceObject">Copies the properties from the supplied <see cref="SysRule" /> object.</param>
		public SysRule (SysRule SourceObject)
		{
			this.Container = SourceObject.Container;
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectId;
			this._principalID = SourceObject.PrincipalId;
			this._schemaID = SourceObject.SchemaId;
			this._definition = SourceObject.Definition;
			this._isUserRule = SourceObject.IsUserRule;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SysRule" /> class.
		/// </summary>
		/// <param name="DataReader">Populates the class from the supplied <see cref="IDataReader" />.</param>
		private SysRule (IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Populates this instance from an open <see cref="IDataReader" />.
		/// </summary>
		/// <param name="dataReader">The IDataReader to use to populate the class.</param>
		/// <returns><b>True</b> if the read is complete and the <see cref="IDataReader" /> was closed, otherwise <b>false</b>.</returns>
		public override bool FromDataReader (IDataReader dataReader)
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
				_isUserRule = dataReader.GetBoolean(5);
			}
			return !dataReader.Read();
		}
		#endregion

		#region Comparison

		/// <summary>
		/// Allows comparison of two different files to see if this entry is equal to the specified entry.
		/// </summary>
		/// <param name="entry">The other file entry.</param>
		/// <param name="options">The options which should be used during comparison.</param>
		/// <param name="additionalDifferences">Additional <see cref="SchemaDifference" /> entries that need to be checked for matches.</param>
		/// <param name="differenceFields">If not equal, this will provide a list of <see cref="SchemaDifferenceField" /> entries for each field that is not equal.</param>
		/// <returns><breturns>true</breturns> if the items are comparable, otherwise <b>false</b>.</returns>
		public override bool IsEqualTo (SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if ((entry as SysRule) == null)
			{
				differenceFields = null;
				return false;
			}

			SysRule comparisonEntry = entry as SysRule;
			List<SchemaDifferenceField> fieldDifferences = null;
			bool isEqual = true;

			if (! options.IgnoreObjectPrincipals)
			{
				string leftValue = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._principalID);
				string rightValue = comparisonEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, comparisonEntry._principalID);
				if (! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(leftValue, rightValue, options.UseCaseSensitiveMatching))
				{
					if (fieldDifferences == null)
					{
						fieldDifferences = new List<SchemaDifferenceField>();
					}
					fieldDifferences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", leftValue, rightValue, FieldDifferenceType.MainEntry));
					isEqual = false;
				}
			}
			string leftSchema = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, this._schemaID);
			string rightSchema = comparisonEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, comparisonEntry._schemaID);
			if (! Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(leftSchema, rightSchema, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("SchemaID", "schema_id", leftSchema, rightSchema, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			if (ComparisonHelper.CompareText(_definition, comparisonEntry._definition, options, true, this, comparisonEntry))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("Definition", "definition", _definition, comparisonEntry._definition, FieldDifferenceType.MainEntry));
				isEqual = false;
			}
			differenceFields = fieldDifferences;
			return isEqual;
		}
		#endregion

		#region Object Properties

		/// <summary>
		/// Gets a list of all of the objects referenced by this object.
		/// </summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> referencedObjects = new List<SysEntry>();
				SysEntry dependentObject = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (dependentObject != null)
				{
					referencedObjects.Add(dependentObject);
				}
				dependentObject = this.Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (dependentObject != null)
				{
					referencedObjects.Add(dependentObject);
				}
				referencedObjects.AddRange(ReferencedExecutableObjects);
				return referencedObjects;
			}
		}

		/// <summary>
		/// Gets the parent Schema object which "owns" this object, or null if there is none.
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return (null);
			}
		}

		/// <summary>
		/// Gets the value to use for identifying this object in the archive with a major identifier type, or zero if the major identification is not used.
		/// </summary>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return (_objectID);
			}
		}

		/// <summary>
		/// Gets the value to use for identifying this object in the archive with a minor identifier type, or zero if the minor identification is not used.
		/// </summary>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return (0);
			}
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return (_name);
			}
		}

		/// <summary>
		/// Gets the value of the major Id for the parent of this object, if there is one.
		/// </summary>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return (0);
			}
		}

		/// <summary>
		/// Gets the Id of the schema that an object lives within, or zero if the object is not schema-bound.
		/// </summary>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return (_schemaID);
			}
		}

		/// <summary>
		/// Gets the Id of the principal that an object lives within, or zero if the object is not principal-bound.
		/// </summary>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return (_principalID);
			}
		}

		/// <summary>
		/// Gets a value which indicates the class of object this is, useful for categorization.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}

		/// <summary>
		/// Gets a value which indicates the type of object this is, useful for categorization.
		/// </summary>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.Rule;
			}
		}

		/// <summary>
		/// Gets the minimum compatibility level required for this object.
		/// </summary>
		/// <value>The minimum database server version.</value>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}

		/// <summary>
		/// Determines whether the object can be part of a transactable script.
		/// </summary>
		/// <param name="serverVersion">The version of the database server this object would be transacted into.</param>
		/// <returns>
		/// 	<b>true</b> if this instance is transactable; otherwise, <b>false</b>.
		/// </returns>
		public override Boolean IsTransactable (DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether or not this object requires dependency checking.
		/// </summary>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return (true);
			}
		}

		/// <summary>
		/// Gets the common name of this type of object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Standalone Rule";
			}
		}

		/// <summary>
		/// Gets the common plural form of the name of this type of object.
		/// </summary>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Standalone Rules";
			}
		}

		/// <summary>
		/// Gets an image which represents this object as an icon or thumbnail.
		/// </summary>
		/// <value>An <see cref="System.Drawing.Image" /> object, or <b>null</b> if there is no icon.</value>
		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return (Garvibex.SchemaEngine.Properties.Resources.SysRule);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance can be compared.
		/// </summary>
		/// <value><b>true</b> if this instance can be compared; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return (this._isUserRule);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance has an owner.
		/// </summary>
		/// <value><b>true</b> if this instance has an owner; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return (true);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is schema scoped.
		/// </summary>
		/// <value><b>true</b> if this instance is schema scoped; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return (true);
			}
		}
		#endregion

		#region Server Functions

		/// <summary>
		/// Build the SQL string to run on the server to determine the presence of this object.
		/// </summary>
		/// <param name="serverVersion">The database version we are targeting with this script.</param>
		/// <returns>The SQL string that was built.</returns>
		public override String GetPresenceCheckSql (DatabaseServerVersion serverVersion)
		{
			StringBuilder sqlString = new StringBuilder(128);
			if (serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sqlString.Append("SELECT * FROM [sysobjects] ");
				sqlString.Append("WHERE ");
				sqlString.Append("[name] = '");
				sqlString.Append(this._name.EscapeSqlQuotes());
				sqlString.Append("'");
				sqlString.Append(" AND OBJECTPROPERTY([id], 'IsRule') = 1");
			}
			else
			{
				sqlString.Append("SELECT * FROM [sys].[objects] ");
				sqlString.Append("WHERE ");
				sqlString.Append("[name] = '");
				sqlString.Append(this._name.EscapeSqlQuotes());
				sqlString.Append("'");
				sqlString.Append(" AND OBJECTPROPERTY([object_id], 'IsRule') = 1");
			}
			return (sqlString.ToString());
		}
		#endregion

		#region SchemaEntry Members
		/// <summary>
		/// Gets the compatibility level.
		/// </summary>
		/// <value>The compatibility level.</value>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return (DatabaseServerVersion.SqlServer2000);
			}
		}
		#endregion

		/// <summary>
		/// Gets a value indicating whether this instance requires ANSI null quoted identifier settings.
		/// </summary>
		/// <value><b>true</b> if this instance requires ANSI null quoted identifier settings; otherwise, <b>false</b>.</value>
		[XmlIgnore]
		public override bool RequiresAnsiNullQuotedIdentifierSettings
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance [uses ansi nulls].
		/// </summary>
		/// <value><c>true</c> if [uses ansi nulls]; otherwise, <c>false</c>.</value>
		public override bool UsesAnsiNulls
		{
			get
			{
				return false;
			}
			set
			{
				// IGNORED!
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance [uses quoted identifier].
		/// </summary>
		/// <value><c>true</c> if [uses quoted identifier]; otherwise, <c>false</c>.</value>
		public override bool UsesQuotedIdentifier
		{
			get
			{
				return false;
			}
			set
			{
				// IGNORED!
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is schema bound.
		/// </summary>
		/// <value><c>true</c> if this instance is schema bound; otherwise, <c>false</c>.</value>
		public override bool IsSchemaBound
		{
			get
			{
				return false;
			}
			set
			{
				// IGNORED!
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance supports alter.
		/// </summary>
		/// <value><b>true</b> if this instance supports alter; otherwise, <b>false</b>.</value>
		public override AlterGenerationSupport SupportsAlter
		{
			get
			{
				return AlterGenerationSupport.NotSupported;
			}
		}

		/// <summary>
		/// Gets the create clause type, used for replacing schema-bound objects.
		/// </summary>
		/// <value>The create clause type.</value>
		[XmlIgnore]
		public override string CreateClause
		{
			get
			{
				return ("RULE");
			}
		}
	}
}
