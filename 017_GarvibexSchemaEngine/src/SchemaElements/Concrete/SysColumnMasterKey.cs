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
	/// A column master key (sys.column_master_keys): where the key that protects column encryption keys is kept.
	/// </summary>
	public sealed class SysColumnMasterKey : SysEntry
	{
		public string Name { get; set; }

		public int ColumnMasterKeyId { get; set; }

		public string KeyStoreProviderName { get; set; }

		public string KeyPath { get; set; }

		public SysColumnMasterKey()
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
				ColumnMasterKeyId = Convert.ToInt32(dataReader.GetValue(1), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(2))
			{
				KeyStoreProviderName = dataReader.GetString(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				KeyPath = dataReader.GetString(3);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			var other = entry as SysColumnMasterKey;
			if (other == null)
			{
				differenceFields = null;
				return false;
			}

			var fields = new List<SchemaDifferenceField>();
			if (!ComparisonHelper.CompareString(Name, other.Name, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Name", "name", Name, other.Name, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(KeyStoreProviderName, other.KeyStoreProviderName, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("KeyStoreProviderName", "key_store_provider_name", KeyStoreProviderName, other.KeyStoreProviderName, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(KeyPath, other.KeyPath, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("KeyPath", "key_path", KeyPath, other.KeyPath, FieldDifferenceType.MainEntry));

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
					q.Append("DROP COLUMN MASTER KEY ").Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					q.Append("CREATE COLUMN MASTER KEY ").AppendLine(ObjectQualifiedName);
					q.Append("WITH (KEY_STORE_PROVIDER_NAME = N'").Append((KeyStoreProviderName ?? string.Empty).EscapeSqlQuotes()).AppendLine("',");
					q.Append("      KEY_PATH = N'").Append((KeyPath ?? string.Empty).EscapeSqlQuotes()).Append("')");
					break;
			}

			return new ScriptStorage(new[] { q.ToString() }, warnings, this, serverVersion, generationType);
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
		public override int ObjectMajorId => ColumnMasterKeyId;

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
		public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.ColumnMasterKey;

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.ColumnMasterKey;

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override bool RequiresDependencyChecking => false;

		[XmlIgnore]
		public override string RepresentativeNoun => "Column Master Key";

		[XmlIgnore]
		public override string RepresentativePlural => "Column Master Keys";

		[XmlIgnore]
		public override Image Icon => Resources.ColumnSecurity;

		[XmlIgnore]
		public override bool IsComparable => true;

		[XmlIgnore]
		public override bool HasOwner => false;

		[XmlIgnore]
		public override bool IsSchemaScoped => false;

		public override bool IsTransactable(DatabaseServerVersion serverVersion) => true;

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return "SELECT * FROM [sys].[column_master_keys] WHERE [name] = '" + Name.EscapeSqlQuotes() + "'";
		}
	}
}
