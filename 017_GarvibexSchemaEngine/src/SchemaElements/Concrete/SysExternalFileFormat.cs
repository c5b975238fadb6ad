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
	/// An external file format (sys.external_file_formats) that describes the files of an external table.
	/// </summary>
	public sealed class SysExternalFileFormat : SysEntry
	{
		public int FileFormatId { get; set; }

		public string Name { get; set; }

		public string FormatType { get; set; }

		public string FieldTerminator { get; set; }

		public string StringDelimiter { get; set; }

		public string DateFormat { get; set; }

		public bool UseTypeDefault { get; set; }

		public string SerdeMethod { get; set; }

		public string RowTerminator { get; set; }

		public string Encoding { get; set; }

		public string DataCompression { get; set; }

		public SysExternalFileFormat()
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
				FileFormatId = Convert.ToInt32(dataReader.GetValue(0), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(1))
			{
				Name = dataReader.GetString(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				FormatType = dataReader.GetString(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				FieldTerminator = dataReader.GetString(3);
			}

			if (!dataReader.IsDBNull(4))
			{
				StringDelimiter = dataReader.GetString(4);
			}

			if (!dataReader.IsDBNull(5))
			{
				DateFormat = dataReader.GetString(5);
			}

			if (!dataReader.IsDBNull(6))
			{
				UseTypeDefault = dataReader.GetBoolean(6);
			}

			if (!dataReader.IsDBNull(7))
			{
				SerdeMethod = dataReader.GetString(7);
			}

			if (!dataReader.IsDBNull(8))
			{
				RowTerminator = dataReader.GetString(8);
			}

			if (!dataReader.IsDBNull(9))
			{
				Encoding = dataReader.GetString(9);
			}

			if (!dataReader.IsDBNull(10))
			{
				DataCompression = dataReader.GetString(10);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			var other = entry as SysExternalFileFormat;
			if (other == null)
			{
				differenceFields = null;
				return false;
			}

			var fields = new List<SchemaDifferenceField>();
			if (!ComparisonHelper.CompareString(Name, other.Name, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Name", "name", Name, other.Name, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(FormatType, other.FormatType, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("FormatType", "format_type", FormatType, other.FormatType, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(FieldTerminator, other.FieldTerminator, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("FieldTerminator", "field_terminator", FieldTerminator, other.FieldTerminator, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(StringDelimiter, other.StringDelimiter, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("StringDelimiter", "string_delimiter", StringDelimiter, other.StringDelimiter, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(DateFormat, other.DateFormat, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("DateFormat", "date_format", DateFormat, other.DateFormat, FieldDifferenceType.MainEntry));
			if (!Equals(UseTypeDefault, other.UseTypeDefault))
				fields.Add(new SchemaDifferenceField("UseTypeDefault", "use_type_default", Convert.ToString(UseTypeDefault, CultureInfo.InvariantCulture), Convert.ToString(other.UseTypeDefault, CultureInfo.InvariantCulture), FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(SerdeMethod, other.SerdeMethod, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("SerdeMethod", "serde_method", SerdeMethod, other.SerdeMethod, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(RowTerminator, other.RowTerminator, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("RowTerminator", "row_terminator", RowTerminator, other.RowTerminator, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(Encoding, other.Encoding, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Encoding", "encoding", Encoding, other.Encoding, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(DataCompression, other.DataCompression, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("DataCompression", "data_compression", DataCompression, other.DataCompression, FieldDifferenceType.MainEntry));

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
					q.Append("DROP EXTERNAL FILE FORMAT ").Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					q.Append("CREATE EXTERNAL FILE FORMAT ").AppendLine(ObjectQualifiedName);
					q.Append("WITH (FORMAT_TYPE = ").Append(FormatType);
					if (string.Equals(FormatType, "DELIMITEDTEXT", StringComparison.OrdinalIgnoreCase))
					{
						var formatOptions = new List<string>();
						AddOption(formatOptions, "FIELD_TERMINATOR", FieldTerminator);
						AddOption(formatOptions, "STRING_DELIMITER", StringDelimiter);
						AddOption(formatOptions, "DATE_FORMAT", DateFormat);
						formatOptions.Add("USE_TYPE_DEFAULT = " + (UseTypeDefault ? "TRUE" : "FALSE"));
						AddOption(formatOptions, "ENCODING", Encoding);
						q.AppendLine(",").Append("      FORMAT_OPTIONS (").Append(string.Join(", ", formatOptions)).Append(")");
					}
					if (!string.IsNullOrEmpty(SerdeMethod))
					{
						q.AppendLine(",").Append("      SERDE_METHOD = N'").Append(SerdeMethod.EscapeSqlQuotes()).Append("'");
					}
					if (!string.IsNullOrEmpty(DataCompression))
					{
						q.AppendLine(",").Append("      DATA_COMPRESSION = N'").Append(DataCompression.EscapeSqlQuotes()).Append("'");
					}
					q.Append(")");
					break;
			}

			return new ScriptStorage(new[] { q.ToString() }, warnings, this, serverVersion, generationType);
		}

		private static void AddOption(List<string> options, string option, string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				options.Add(option + " = N'" + value.EscapeSqlQuotes() + "'");
			}
		}

		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				var references = new List<SysEntry>();

				return references;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal => null;

		[XmlIgnore]
		public override int ObjectMajorId => FileFormatId;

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
		public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.ExternalFileFormat;

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.ExternalFileFormat;

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override bool RequiresDependencyChecking => false;

		[XmlIgnore]
		public override string RepresentativeNoun => "External File Format";

		[XmlIgnore]
		public override string RepresentativePlural => "External File Formats";

		[XmlIgnore]
		public override Image Icon => Resources.ExternalFileFormat;

		[XmlIgnore]
		public override bool IsComparable => true;

		[XmlIgnore]
		public override bool HasOwner => false;

		[XmlIgnore]
		public override bool IsSchemaScoped => false;

		public override bool IsTransactable(DatabaseServerVersion serverVersion) => true;

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return "SELECT * FROM [sys].[external_file_formats] WHERE [name] = '" + Name.EscapeSqlQuotes() + "'";
		}
	}
}
