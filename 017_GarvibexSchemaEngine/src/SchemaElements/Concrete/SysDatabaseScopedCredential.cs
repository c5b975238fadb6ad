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
	/// A database scoped credential (sys.database_scoped_credentials). Its secret cannot be read, so a script of it needs the secret filled in by hand.
	/// </summary>
	public sealed class SysDatabaseScopedCredential : SysEntry
	{
		public int CredentialId { get; set; }

		public string Name { get; set; }

		public string CredentialIdentity { get; set; }

		public SysDatabaseScopedCredential()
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
				CredentialId = Convert.ToInt32(dataReader.GetValue(0), CultureInfo.InvariantCulture);
			}

			if (!dataReader.IsDBNull(1))
			{
				Name = dataReader.GetString(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				CredentialIdentity = dataReader.GetString(2);
			}

			return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			var other = entry as SysDatabaseScopedCredential;
			if (other == null)
			{
				differenceFields = null;
				return false;
			}

			var fields = new List<SchemaDifferenceField>();
			if (!ComparisonHelper.CompareString(Name, other.Name, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("Name", "name", Name, other.Name, FieldDifferenceType.MainEntry));
			if (!ComparisonHelper.CompareString(CredentialIdentity, other.CredentialIdentity, options.UseCaseSensitiveMatching))
				fields.Add(new SchemaDifferenceField("CredentialIdentity", "credential_identity", CredentialIdentity, other.CredentialIdentity, FieldDifferenceType.MainEntry));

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
					q.Append("DROP DATABASE SCOPED CREDENTIAL ").Append(ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Strings.SysDatabaseScopedCredential_Script_Database_scoped_credentials_cannot_be_scripted_accurately_due_to_the_limited_access_to_the_meta_data__Manual_intervention_will_be_required_for_database_scoped_credential__0__, Name), this));
					q.Append("CREATE DATABASE SCOPED CREDENTIAL ").AppendLine(ObjectQualifiedName);
					q.Append("WITH IDENTITY = N'").Append((CredentialIdentity ?? string.Empty).EscapeSqlQuotes()).Append("'");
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
		public override int ObjectMajorId => CredentialId;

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
		public override DatabaseObjectClass ObjectClass => DatabaseObjectClass.Credential;

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass => DatabaseObjectSubClass.Credential;

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel => DatabaseServerVersion.SqlServer2016;

		[XmlIgnore]
		public override bool RequiresDependencyChecking => false;

		[XmlIgnore]
		public override string RepresentativeNoun => "Database Scoped Credential";

		[XmlIgnore]
		public override string RepresentativePlural => "Database Scoped Credentials";

		[XmlIgnore]
		public override Image Icon => Resources.SysCredential;

		[XmlIgnore]
		public override bool IsComparable => true;

		[XmlIgnore]
		public override bool HasOwner => false;

		[XmlIgnore]
		public override bool IsSchemaScoped => false;

		public override bool IsTransactable(DatabaseServerVersion serverVersion) => true;

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			return "SELECT * FROM [sys].[database_scoped_credentials] WHERE [name] = '" + Name.EscapeSqlQuotes() + "'";
		}
	}
}
