using System;
using System.Text;
using System.Xml.Serialization;
using System.Data;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Security.Cryptography;

using GarbeNix.Common;
using GarbeNix.Common.Sql;

using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;
using Pw=GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	///<summary>
	/// Represents a SQL Server application role object.
	///</summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysApplicationRole : SysDatabasePrincipal
	{

		///<summary>
		/// The name of the application role.
		///</summary>
		private string _name = string.Empty;

		///<inheritdoc/>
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

		///<summary>
		/// The id of the application role.
		///</summary>
		private int _principalID;

		///<inheritdoc/>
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

		///<summary>
		/// The default schema of the application role. Only supported
		/// in SQL Server 2005 or above.
		///</summary>
		private string _defaultSchemaName = string.Empty;

		///<summary>
		/// The default schema of the application role. Only supported
		/// in SQL Server 2005 or above.
		///</summary>
		public string DefaultSchemaName
		{
			get
			{
				return _defaultSchemaName;
			}
			set
			{
				_defaultSchemaName = value;
			}
		}

		///<summary>
		/// The id of the default schema the application role.
		///</summary>
		private int _defaultSchemaID;

		///<summary>
		/// The id of the default schema the application role.
		///</summary>
		public int DefaultSchemaID
		{
			get
			{
				return _defaultSchemaID;
			}
			set
			{
				_defaultSchemaID = value;
			}

		}
	
		#region Constructors
		///<summary>
		/// Initializes a new <see cref="SysApplicationRole"/> class.
		///</summary>
		public SysApplicationRole()
		{
		}

		///<summary>
		/// Copy constructor.
		///</summary>
		public SysApplicationRole(SysApplicationRole SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_principalID = SourceObject.PrincipalId;
			_defaultSchemaName = SourceObject.DefaultSchemaName;
			_defaultSchemaID = SourceObject.DefaultSchemaID;

		}

		///<summary>
		/// Constructor for a <see cref="SysApplicationRole"/> class that takes an <see cref="System.Data.IDataReader"/>.
		///</summary>
		private SysApplicationRole(System.Data.IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion




		#region Specific Methods (and accessors)


		///<inheritdoc/>
		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			if(!dataReader.IsDBNull(0)){_name = dataReader.GetString(0);}
			if(!dataReader.IsDBNull(1)){_principalID = dataReader.GetInt32(1);}
			if(!dataReader.IsDBNull(2)){_defaultSchemaName = dataReader.GetString(2);}
			if(!dataReader.IsDBNull(3)){_defaultSchemaID = dataReader.GetInt32(3);}
			return !dataReader.Read();;

		}




		///<inheritdoc/>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			// By default if we don't know how to compare the entry then it's not equal.
			if(!(entry is SysApplicationRole))
			{
				differenceFields = null;
				return false;
			}  

			SysApplicationRole OtherVersion = entry as SysApplicationRole;
			List<SchemaDifferenceField> differences = null;
			bool boolEquality = true;

			if(!ComparisonHelper.CompareString(_defaultSchemaName, OtherVersion._defaultSchemaName, options.UseCaseSensitiveMatching))
			{
				if(differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}

				differences.Add( 
					new SchemaDifferenceField("DefaultSchemaName", "default_schema_name"
					, _defaultSchemaName, OtherVersion._defaultSchemaName, FieldDifferenceType.MainEntry));

				boolEquality = false;
			}



			differenceFields = differences;
			return boolEquality;
		}

		#endregion

		#region Abstract member implementations
		/// <summary>
		/// Gets a list of objects that are referenced by this one.
		/// </summary>
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				return new List<SysEntry>();
			}
		}

		/// <summary>
		/// Gets the parent object this schema element is attached to.
		/// </summary>
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return _principalID;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return 0;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.DatabasePrincipal;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.ApplicationRole;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}

		///<inheritdoc/>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Application Role";
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Application Roles";
			}
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
				return Resources.SysApplicationRole;
			}
		}

		/// <inheritdoc/>
		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return !ComparisonHelper.IsBuiltInPrincipalOrSchemaName(_name);
			}
		}

		/// <inheritdoc/>
		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}

		/// <inheritdoc/>
		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Generates a random password for a newly scripted application role.
		/// </summary>
		private static string GeneratePassword()
		{
			byte[] bytes = new byte[24];
			RandomNumberGenerator.Create().GetBytes(bytes);
			return Convert.ToBase64String(bytes) + "#";
		}

		///<inheritdoc/>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if(options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			StringBuilder sb = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
					{
						sb.Append("DROP APPLICATION ROLE ");
						sb.Append(_name.DelimitSqlIdentifier());
						sb.Append(";");
					}
					else
					{
						sb.Append("sp_dropapprole '");
						sb.Append(_name.EscapeSqlQuotes());
						sb.Append("';");
					}				
					break;

				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					string password = GeneratePassword();
					if(serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
					{
						sb.Append("CREATE APPLICATION ROLE ");
						sb.AppendLine(_name.DelimitSqlIdentifier());
						sb.Append("WITH PASSWORD = '" + password + "'");

						if(!string.IsNullOrEmpty(_defaultSchemaName))
						{
							sb.Append(", DEFAULT_SCHEMA = " + _defaultSchemaName.DelimitSqlIdentifier());
						}

						sb.Append(";");
					}
					else
					{
						sb.Append("sp_addapprole '");
						sb.Append(_name.EscapeSqlQuotes());
						sb.Append("', '" + password + "';");
					}

					warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Low, 
						string.Format(CultureInfo.CurrentCulture, "Application role {0} created with generated password '{1}'; store it securely or reset it.", _name, password)
						, this));
					break;
			}

			return new ScriptStorage(new string[] {sb.ToString()}, warnings, this, serverVersion, generationType );
		}

		///<inheritdoc/>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sb = new StringBuilder(128);
			
			if(serverVersion == DatabaseServerVersion.SqlServer2000)
			{
				sb.Append("SELECT * FROM [sysusers] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
			}
			else
			{
				sb.Append("SELECT * FROM [sys].[database_principals] ");
				sb.Append("WHERE ");
				sb.Append("[name] = '");
				sb.Append(_name.EscapeSqlQuotes());
				sb.Append("'");
			}

			return sb.ToString();
		}

		///<inheritdoc/>
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				DatabaseServerVersion version = DatabaseServerVersion.SqlServer2000;
			
				if( !string.IsNullOrEmpty(_defaultSchemaName))
				{
					version = DatabaseServerVersion.SqlServer2005;
				}

				return version;
			}
		}


		#endregion



	}
}
