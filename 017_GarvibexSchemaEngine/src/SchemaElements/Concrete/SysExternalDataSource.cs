using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// An external data source (sys.external_data_sources): a Hadoop cluster, a remote database or a shard map that external tables read from.
	/// </summary>
	public sealed class SysExternalDataSource : SysEntry
	{
		public int DataSourceId { get; set; }

		public string Name { get; set; }

		public string Location { get; set; }

		public int DataSourceType { get; set; }

		public string ResourceManagerLocation { get; set; }

		public int CredentialId { get; set; }

		public string DatabaseName { get; set; }

		public string ShardMapName { get; set; }

		public SysExternalDataSource()
		{
		}

		/// <summary>
		/// Reads one row; the columns come in the order of the properties. Returns true when the
		/// reader has no further row.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				DataSourceId = Convert.ToInt32(dataReader.GetValue(0), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(1))
			{
				Name = dataReader.GetString(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				Location = dataReader.GetString(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				DataSourceType = Convert.ToInt32(dataReader.GetValue(3), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(4))
			{
				ResourceManagerLocation = dataReader.GetString(4);
			}

			if (!dataReader.IsDBNull(5))
			{
				CredentialId = Convert.ToInt32(dataReader.GetValue(5), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(6))
			{
				DatabaseName = dataReader.GetString(6);
			}

			if (!dataReader.IsDBNull(7))
			{
				ShardMapName = dataReader.GetString(7);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			var other = entry as SysExternalDataSource;
			if (other == null)
			{
				differenceFields = null;
				return false;
			}

			var fields = new List<SchemaDifferenceField>();
			if (!ComparisonHelper.CompareString(Name, other.Name, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Name", "name", Name, other.Name, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(Location, other.Location, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Location", "location", Location, other.Location, FieldDifferenceType.MainEntry));
			if (!Equals(DataSourceType, other.DataSourceType))
				fields.Add(new SchemaDifferenceField("DataSourceType", "type", Convert.ToString(DataSourceType, CultureInfo.InvariantCulture), Convert.ToString(other.DataSourceType, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(ResourceManagerLocation, other.ResourceManagerLocation, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("ResourceManagerLocation", "resource_manager_location", ResourceManagerLocation, other.ResourceManagerLocation, FieldDifferenceType.MainEntry));
			if (!Equals(CredentialId, other.CredentialId))
				fields.Add(new SchemaDifferenceField("CredentialId", "credential_id", Convert.ToString(CredentialId, CultureInfo.InvariantCulture), Convert.ToString(other.CredentialId, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(DatabaseName, other.DatabaseName, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("DatabaseName", "database_name", DatabaseName, other.DatabaseName, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(ShardMapName, other.ShardMapName, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("ShardMapName", "shard_map_name", ShardMapName, other.ShardMapName, FieldDifferenceType.MainEntry));

			differenceFields = fields.Count > 0 ? fields : null;
			return fields.Count == 0;
		}

		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentNullException("options");
			}

			var warnings = new List<ScriptGenerationWarning>(0);
			var q = new StringBuilder(256);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					q.Append("DROP EXTERNAL DATA SOURCE ").Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					q.Append("CREATE EXTERNAL DATA SOURCE ").AppendLine(ObjectQualifiedName);
					q.Append("WITH (TYPE = ").Append(TypeName);
					AppendOption(q, "LOCATION", Location);
					AppendOption(q, "RESOURCE_MANAGER_LOCATION", ResourceManagerLocation);
					AppendOption(q, "DATABASE_NAME", DatabaseName);
					AppendOption(q, "SHARD_MAP_NAME", ShardMapName);
					SysEntry credential = CredentialId > 0 ? Container.GetClassedObject(DatabaseObjectClass.Credential, CredentialId) : null;
					if (credential != null)
					{
						q.AppendLine(",").Append("      CREDENTIAL = ").Append(credential.ObjectQualifiedName);
					}
					q.Append(")");
					break;
			}

			return new ScriptStorage(new[] { q.ToString() }, warnings, this, serverVersion, generationType);
		}

		/// <summary>
		/// The TYPE keyword for the type number of sys.external_data_sources.
		/// </summary>
		private string TypeName
		{
			get
			{
				switch (DataSourceType)
				{
					case 0: return "HADOOP";
					case 1: return "RDBMS";
					case 2: return "SHARD_MAP_MANAGER";
					case 5: return "BLOB_STORAGE";
					default: return DataSourceType.ToString(CultureInfo.InvariantCulture);
				}
			}
		}

		private static void AppendOption(StringBuilder q, string option, string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				q.AppendLine(",").Append("      ").Append(option).Append(" = N'").Append(value.EscapeSqlQuotes()).Append("'");
			}
		}

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				var references = new List<SysEntry>();
				SysEntry credential = CredentialId > 0 ? Container.GetClassedObject(DatabaseObjectClass.Credential, CredentialId) : null;
				if (credential != null)
				{
					references.Add(credential);
				}
				return references;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal => null;

		[XmlIgnore]
		public override int ObjectMajorId => DataSourceId;

		[XmlIgnore]
		public override int ObjectMinorId => 0;

		[XmlIgnore]
		public override string ObjectName => Name;

		[XmlIgnore]
		public override int ParentObjectMajorId => 0;

		[XmlIgnore]
		public override int ObjectSchemaId => 0;

		[XmlIgnore]
		public override int ObjectPrincipalId => 0;

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.ExternalDataSource;

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.ExternalDataSource;

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override bool RequiresDependencyChecking => false;

		[XmlIgnore]
		public override string RepresentativeNoun => "External Data Source";

		[XmlIgnore]
		public override string RepresentativePlural => "External Data Sources";

		[XmlIgnore]
		public override Image Icon => Resources.ExternalDataSource;

		[XmlIgnore]
		public override bool IsComparable => true;

		[XmlIgnore]
		public override bool HasOwner => false;

		[XmlIgnore]
		public override bool IsSchemaScoped => false;

		public override bool IsTransactable(DatabaseServerVersion serverVersion) => true;

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return "SELECT * FROM [sys].[external_data_sources] WHERE [name] = '" + Name.EscapeSqlQuotes() + "'";
		}
	}
}
