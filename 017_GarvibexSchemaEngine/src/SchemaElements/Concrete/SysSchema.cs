using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

using Garvibex.SchemaEngine.Attributes;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Schema element representing a single database object.
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysSchema : SysEntry
	{
		private List<SysEntry> _members;

		#region Field Definitions

		private int _schemaID;
		private int _principalID;

		#endregion Field Definitions

		#region Private Fields

		private string _name = string.Empty;

		#endregion Private Fields

		[XmlIgnore()]
		public override AlterGenerationSupport SupportsAlter
		{
			get { return AlterGenerationSupport.NotSupported; }
		}

		/// <summary>
		/// Gets the collection of all database objects that belong to this schema.
		/// </summary>
		[XmlIgnore()]
		public List<SysEntry> Members
		{
			get
			{
				if (_members == null)
				{
					InitialiseMembers();
				}
				return _members;
			}
		}

		private void InitialiseMembers()
		{
			_members = new List<SysEntry>(
				from se in Container
				where se.IsSchemaScoped && se.ObjectSchemaId == _schemaID
				select se);
		}

		/// <summary>
		/// Name of the schema.
		/// </summary>
		public string Name
		{
			get { return _name; }
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// ID of the schema.
		/// </summary>
		public int SchemaID
		{
			get { return _schemaID; }
			set
			{
				_schemaID = value;
			}
		}

		/// <summary>
		/// ID of the database user who is the owner of this schema. This is only editable
		/// at design-time if the database owner can change the schema ownership.
		/// </summary>
		public int PrincipalID
		{
			get { return _principalID; }
			set
			{
				_principalID = value;
			}
		}

		#region Constructors

		public SysSchema()
		{
		}

		public SysSchema(SysSchema SourceObject)
		{
			Container = SourceObject.Container;

			_name = SourceObject.Name;
			_schemaID = SourceObject.SchemaID;
			_principalID = SourceObject.PrincipalID;
		}

		private SysSchema(IDataReader DataReader)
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
				_schemaID = dataReader.GetInt32(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				_principalID = dataReader.GetInt32(2);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options,
            IList<SchemaDifference> additionalDifferences,
			out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysSchema))
			{
				differenceFields = null;
				return false;
			}

			SysSchema obj = entry as SysSchema;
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
				return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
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
			get { return _schemaID; }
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
			get { return 0 /* Schemas have a NULL schema ID in the catalog*/; }
		}

		/// <summary>
		/// Gets the principal ID of the object.
		/// </summary>
		[XmlIgnore()]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}

		[XmlIgnore()]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.Schema; }
		}

		[XmlIgnore()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.Schema; }
		}

		/// <summary>
		/// Returns the lowest version of SQL Server that this schema element is 
		/// compatible with.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Gets a value indicating whether dependency checking (ie. synchronisation) is
		/// required for this database entry.
		/// </summary>
		[XmlIgnore()]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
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
			get { return "Schema"; }
		}

		[XmlIgnore()]
		public override string RepresentativePlural
		{
			get { return "Schemas"; }
		}

		[XmlIgnore()]
		public override Image Icon
		{
			get { return Resources.SysSchema; }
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
			get { return !ComparisonHelper.IsBuiltInPrincipalOrSchemaName(_name); }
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
			get { return false; }
		}

		/// <summary>
		/// Generates DDL in SQL Server syntax.
		/// This can return null for some objects, but not all, as defined
		/// in MinimumCompatabilityLevel. Objects may change this value to
		/// suit their own drawing style, if appropriate.
		/// </summary>
		/// <param name="generationType">
		/// A value from the ScriptGenerationType enumeration indicating the style of script required.
		/// </param>
		/// <param name="options">
		/// The options to use when generating the object.
		/// </param>
		/// <param name="serverVersion">
		/// A value from the SupportedSqlServerVersion enumeration indicating the version of SQL Server
		/// targetted for the operation. Use this if version specific syntax is required.
		/// </param>
		/// <returns>
		/// A string type containing the DDL. Null is OK if IServerScriptable is unsupported.
		/// </returns>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options,
			DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder returnValue = new StringBuilder(256);
			List<ScriptGenerationWarning> generationWarnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					returnValue.Append("DROP SCHEMA ");
					returnValue.Append(_name.DelimitSqlIdentifier());
					returnValue.Append(";");
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					returnValue.Append("CREATE SCHEMA ");
					returnValue.Append(_name.DelimitSqlIdentifier());

					string principalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
					if (!String.IsNullOrEmpty(principalName))
					{
						returnValue.AppendLine();
						returnValue.Append("AUTHORIZATION ");
                        returnValue.Append(principalName.DelimitSqlIdentifier());
						returnValue.Append(";");
					}
					break;
				default:
					break;
			}

            return new ScriptStorage(new string[] { returnValue.ToString() }, generationWarnings, this, serverVersion, generationType);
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

			returnValue.Append("SELECT * FROM [sys].[schemas] ");
			returnValue.Append("WHERE ");
			returnValue.Append("[name] = '");
			returnValue.Append(_name.EscapeSqlQuotes());
			returnValue.Append("'");

			return returnValue.ToString();
		}

		/// <summary>
		/// Gets the lowest version of SQL Server that this database entry is compatible 
		/// with.
		/// </summary>
		[XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		#endregion SysEntry Implementation
	}
}
