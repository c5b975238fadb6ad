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
using GarbeNix.Common.Sql.Helper;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// An external table (sys.external_tables): a table whose rows live in an external data source.
	/// </summary>
	public sealed class SysExternalTable : SysEntry
	{
		public string Name { get; set; }

		public int ObjectId { get; set; }

		public int PrincipalId { get; set; }

		public int SchemaId { get; set; }

		public int ParentObjectId { get; set; }

		public bool UsesAnsiNulls { get; set; }

		public int DataSourceId { get; set; }

		public int FileFormatId { get; set; }

		public string Location { get; set; }

		public string RejectType { get; set; }

		public double RejectValue { get; set; }

		public double? RejectSampleValue { get; set; }

		public DistributionType? DistributionType { get; set; }

		public int ShardingColId { get; set; }

		public string RemoteSchemaName { get; set; }

		public string RemoteObjectName { get; set; }

		public SysExternalTable()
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
				Name = dataReader.GetString(0);
			}

			if (!dataReader.IsDBNull(1))
			{
				ObjectId = Convert.ToInt32(dataReader.GetValue(1), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(2))
			{
				PrincipalId = Convert.ToInt32(dataReader.GetValue(2), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(3))
			{
				SchemaId = Convert.ToInt32(dataReader.GetValue(3), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(4))
			{
				ParentObjectId = Convert.ToInt32(dataReader.GetValue(4), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(5))
			{
				UsesAnsiNulls = dataReader.GetBoolean(5);
			}

			if (!dataReader.IsDBNull(6))
			{
				DataSourceId = Convert.ToInt32(dataReader.GetValue(6), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(7))
			{
				FileFormatId = Convert.ToInt32(dataReader.GetValue(7), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(8))
			{
				Location = dataReader.GetString(8);
			}

			if (!dataReader.IsDBNull(9))
			{
				RejectType = dataReader.GetString(9);
			}

			if (!dataReader.IsDBNull(10))
			{
				RejectValue = Convert.ToDouble(dataReader.GetValue(10), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(11))
			{
				RejectSampleValue = Convert.ToDouble(dataReader.GetValue(11), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(12))
			{
				DistributionType = (DistributionType)Convert.ToInt32(dataReader.GetValue(12), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(13))
			{
				ShardingColId = Convert.ToInt32(dataReader.GetValue(13), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(14))
			{
				RemoteSchemaName = dataReader.GetString(14);
			}

			if (!dataReader.IsDBNull(15))
			{
				RemoteObjectName = dataReader.GetString(15);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			var other = entry as SysExternalTable;
			if (other == null)
			{
				differenceFields = null;
				return false;
			}

			var fields = new List<SchemaDifferenceField>();
			if (!ComparisonHelper.CompareString(Name, other.Name, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Name", "name", Name, other.Name, FieldDifferenceType.MainEntry));
			if (!Equals(UsesAnsiNulls, other.UsesAnsiNulls))
				fields.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", Convert.ToString(UsesAnsiNulls, CultureInfo.InvariantCulture), Convert.ToString(other.UsesAnsiNulls, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(Location, other.Location, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Location", "location", Location, other.Location, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(RejectType, other.RejectType, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("RejectType", "reject_type", RejectType, other.RejectType, FieldDifferenceType.MainEntry));
			if (!Equals(RejectValue, other.RejectValue))
				fields.Add(new SchemaDifferenceField("RejectValue", "reject_value", Convert.ToString(RejectValue, CultureInfo.InvariantCulture), Convert.ToString(other.RejectValue, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!Equals(RejectSampleValue, other.RejectSampleValue))
				fields.Add(new SchemaDifferenceField("RejectSampleValue", "reject_sample_value", (RejectSampleValue.HasValue ? Convert.ToString(RejectSampleValue.Value, CultureInfo.InvariantCulture) : string.Empty), (other.RejectSampleValue.HasValue ? Convert.ToString(other.RejectSampleValue.Value, CultureInfo.InvariantCulture) : string.Empty), FieldDifferenceType.MainEntry));
			if (!Equals(DistributionType, other.DistributionType))
				fields.Add(new SchemaDifferenceField("DistributionType", "distribution_type", (DistributionType.HasValue ? Convert.ToString(DistributionType.Value, CultureInfo.InvariantCulture) : string.Empty), (other.DistributionType.HasValue ? Convert.ToString(other.DistributionType.Value, CultureInfo.InvariantCulture) : string.Empty), FieldDifferenceType.MainEntry));
			if (!Equals(ShardingColId, other.ShardingColId))
				fields.Add(new SchemaDifferenceField("ShardingColId", "sharding_col_id", Convert.ToString(ShardingColId, CultureInfo.InvariantCulture), Convert.ToString(other.ShardingColId, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(RemoteSchemaName, other.RemoteSchemaName, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("RemoteSchemaName", "remote_schema_name", RemoteSchemaName, other.RemoteSchemaName, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(RemoteObjectName, other.RemoteObjectName, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("RemoteObjectName", "remote_object_name", RemoteObjectName, other.RemoteObjectName, FieldDifferenceType.MainEntry));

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
					q.Append("DROP EXTERNAL TABLE ").Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					q.Append("CREATE EXTERNAL TABLE ").Append(ObjectQualifiedName).AppendLine(" (");
					var columns = new List<string>();
					string shardingColumn = null;
					foreach (SysColumn column in Columns)
					{
						bool isLargeValueType;
						columns.Add("  " + column.Name.DelimitSqlIdentifier() + " " + column.DescribeDataType(options, serverVersion, warnings, false, false, false, false, false, false, out isLargeValueType));
						if (column.ColumnID == ShardingColId)
						{
							shardingColumn = column.Name;
						}
					}
					q.AppendLine(string.Join("," + Environment.NewLine, columns));
					q.AppendLine(")");
					SysEntry dataSource = Container.GetClassedObject(DatabaseObjectClass.ExternalDataSource, DataSourceId);
					SysEntry fileFormat = Container.GetClassedObject(DatabaseObjectClass.ExternalFileFormat, FileFormatId);
					var with = new List<string>();
					if (dataSource != null)
					{
						with.Add("DATA_SOURCE = " + dataSource.ObjectQualifiedName);
					}
					if (!string.IsNullOrEmpty(Location))
					{
						with.Add("LOCATION = N'" + Location.EscapeSqlQuotes() + "'");
					}
					if (fileFormat != null)
					{
						with.Add("FILE_FORMAT = " + fileFormat.ObjectQualifiedName);
						if (!string.IsNullOrEmpty(RejectType))
						{
							with.Add("REJECT_TYPE = " + RejectType.ToUpperInvariant());
							with.Add("REJECT_VALUE = " + RejectValue.ToString(CultureInfo.InvariantCulture));
						}
						if (RejectSampleValue.HasValue)
						{
							with.Add("REJECT_SAMPLE_VALUE = " + RejectSampleValue.Value.ToString(CultureInfo.InvariantCulture));
						}
					}
					if (!string.IsNullOrEmpty(RemoteSchemaName))
					{
						with.Add("SCHEMA_NAME = N'" + RemoteSchemaName.EscapeSqlQuotes() + "'");
					}
					if (!string.IsNullOrEmpty(RemoteObjectName))
					{
						with.Add("OBJECT_NAME = N'" + RemoteObjectName.EscapeSqlQuotes() + "'");
					}
					if (DistributionType.HasValue)
					{
						with.Add("DISTRIBUTION = " + DistributionType.Value.GetSql() + (DistributionType.Value == Enumerations.SchemaElements.DistributionType.Sharded && shardingColumn != null ? "(" + shardingColumn.DelimitSqlIdentifier() + ")" : string.Empty));
					}
					q.Append("WITH (").Append(string.Join("," + Environment.NewLine + "      ", with)).Append(")");
					break;
			}

			return new ScriptStorage(new[] { q.ToString() }, warnings, this, serverVersion, generationType);
		}

		/// <summary>
		/// The columns of the external table.
		/// </summary>
		[XmlIgnore]
		public IEnumerable<SysColumn> Columns => Container.GetColumnsForObject(this);

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				var references = new List<SysEntry>();
				foreach (var reference in new[] { Container.GetClassedObject(DatabaseObjectClass.Schema, SchemaId), Container.GetClassedObject(DatabaseObjectClass.ExternalDataSource, DataSourceId), Container.GetClassedObject(DatabaseObjectClass.ExternalFileFormat, FileFormatId) })
				{
					if (reference != null)
					{
						references.Add(reference);
					}
				}
				return references;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal => Container.GetClassedObject(DatabaseObjectClass.Schema, SchemaId);

		[XmlIgnore]
		public override int ObjectMajorId => ObjectId;

		[XmlIgnore]
		public override int ObjectMinorId => 0;

		[XmlIgnore]
		public override string ObjectName => Name;

		[XmlIgnore]
		public override int ParentObjectMajorId => 0;

		[XmlIgnore]
		public override int ObjectSchemaId => SchemaId;

		[XmlIgnore]
		public override int ObjectPrincipalId => PrincipalId;

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.ObjectOrColumn;

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.ExternalTable;

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override bool RequiresDependencyChecking => false;

		[XmlIgnore]
		public override string RepresentativeNoun => "External Table";

		[XmlIgnore]
		public override string RepresentativePlural => "External Tables";

		[XmlIgnore]
		public override Image Icon => Resources.ExternalTable;

		[XmlIgnore]
		public override bool IsComparable => true;

		[XmlIgnore]
		public override bool HasOwner => true;

		[XmlIgnore]
		public override bool IsSchemaScoped => true;

		public override bool IsTransactable(DatabaseServerVersion serverVersion) => true;

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return "SELECT * FROM [sys].[external_tables] WHERE [name] = '" + Name.EscapeSqlQuotes() + "'" + " AND [schema_id] = SCHEMA_ID('" + ObjectSchemaName.EscapeSqlQuotes() + "')";
		}
	}
}
