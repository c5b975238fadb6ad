/*
 * Models a database's remote data archive setting as a schema entry that is filled from a reader
 * row, compared with the entry in another container, and turned into T-SQL. Script writes ALTER
 * DATABASE statements for whichever database the script runs in. For Create it looks up the linked
 * external data source through the shared Container and, unless the federated service account flag
 * is set, that source's database scoped credential. IsEqualTo and ReferencedObjectsInternal
 * resolve the same data source id through the Container, so the entry must be attached to a
 * container before these members are used.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// ObjectName and ObjectMajorId come from the remote database name and id, while the minor,
	/// parent, schema and principal ids are all zero.
	/// </summary>
	[Localizable(false)]
	[Serializable]
	public class SysRemoteDatabase : SysEntry
	{
		#region Public Methods
		/// <summary>
		/// Only Drop and Create produce text; any other generation type leaves the script empty
		/// with no warnings. A missing data source or credential adds a Critical warning instead of
		/// throwing.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentNullException("options");
			}
			StringBuilder remoteScript = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
			switch (generationType)
			{
				case ScriptGenerationType.Drop:
					// DB_NAME() is concatenated into @sql when the batch runs, so archiving is
					// switched off for the database the script is executed in, and the built
					// statement is then run through EXEC.
					remoteScript.AppendLine("DECLARE @sql nvarchar(4000)");
					remoteScript.AppendLine("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] SET REMOTE_DATA_ARCHIVE = OFF'");
					remoteScript.AppendLine("EXEC (@sql);");
					break;
				case ScriptGenerationType.Create:
					// The as-cast gives null both when no entry has this id and when the entry is
					// not an external data source, and both cases take the warning path.
					SysExternalDataSource dataSource = this.Container.GetClassedObject(DatabaseObjectClass.ExternalDataSource, this.DataSourceId) as SysExternalDataSource;
					if (dataSource == null)
					{
						warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Critical, string.Format(CultureInfo.CurrentCulture, "Could not find datasource associated with entry {0}.", new object[] { this.ObjectDesriptiveName }), this));
					}
					else
					{
						remoteScript.AppendLine("DECLARE @sql nvarchar(4000)");
						// The location sits inside an N'' literal that is itself inside the @sql
						// literal, so each quote is doubled twice: a location of a'b is written as
						// a''''b, @sql then holds N'a''b', and the executed statement reads a'b.
						remoteScript.Append("SET @sql = 'ALTER DATABASE [' + DB_NAME() + '] SET REMOTE_DATA_ARCHIVE = ON (SERVER = N''").Append(dataSource.Location.Replace("'", "''''")).Append("''");
						// With the federated account no credential is looked up or emitted.
						if (this.FederatedServiceAccount)
						{
							remoteScript.Append(", FEDERATED_SERVICE_ACCOUNT = ON");
						}
						else
						{
							// The credential is found through the data source's CredentialId, not
							// through a field of this entry.
							SysDatabaseScopedCredential sysDatabaseScopedCredential = this.Container.GetClassedObject(DatabaseObjectClass.Credential, dataSource.CredentialId) as SysDatabaseScopedCredential;
							if (sysDatabaseScopedCredential == null)
							{
								warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Critical, string.Format(CultureInfo.CurrentCulture, "Could not find credential associated with entry {0}.", new object[] { this.ObjectDesriptiveName }), this));
							}
							else
							{
								// The credential name is only inside the @sql literal, so its
								// quotes are doubled once: X'Y is written as X''Y and executes as
								// X'Y. If the credential is missing, the statement is still closed
								// without a CREDENTIAL clause.
								remoteScript.Append(", CREDENTIAL = ").Append(sysDatabaseScopedCredential.ObjectQualifiedName.Replace("'", "''"));
							}
						}
						// Closes the ON ( list and then the @sql literal.
						remoteScript.AppendLine(")'");
						remoteScript.AppendLine("EXEC (@sql);");
					}
					break;
			}
			return new ScriptStorage(new string[] { remoteScript.ToString() }, warnings, this, serverVersion, generationType);
		}

		internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
		{
			// Matching is by class alone: the first RemoteDatabase entry of the other container is
			// the equivalent, or null when it has none.
			return container.FindAllEntriesByClass(DatabaseObjectClass.RemoteDatabase).FirstOrDefault();
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder presenceCheckQueryBuilder = new StringBuilder(128);
			presenceCheckQueryBuilder.Append("SELECT * FROM [sys].[remote_data_archive_databases] ");
			presenceCheckQueryBuilder.Append("WHERE ");
			presenceCheckQueryBuilder.Append("[remote_database_name] = '");
			// Quotes in the name are doubled so that it stays one T-SQL literal.
			presenceCheckQueryBuilder.Append(this.RemoteDatabaseName.Replace("'", "''"));
			presenceCheckQueryBuilder.Append("'");
			return presenceCheckQueryBuilder.ToString();
		}
		#endregion

		#region Public properties
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2016;
			}
		}

		public int RemoteDatabaseId { get; set; }
		public string RemoteDatabaseName { get; set; }
		/// <summary>
		/// Id of an external data source; it is resolved through the Container by Script, IsEqualTo
		/// and ReferencedObjectsInternal.
		/// </summary>
		public int DataSourceId { get; set; }
		public bool FederatedServiceAccount { get; set; }
		#endregion

		#region Constructors
		public SysRemoteDatabase() : base()
		{

		}

		public SysRemoteDatabase(SysRemoteDatabase sourceObject) : base()
		{
			// Copies the container reference and the four stored values from sourceObject, which
			// must not be null.
			this.Container = sourceObject.Container;
			this.RemoteDatabaseId = sourceObject.RemoteDatabaseId;
			this.RemoteDatabaseName = sourceObject.RemoteDatabaseName;
			this.DataSourceId = sourceObject.DataSourceId;
			this.FederatedServiceAccount = sourceObject.FederatedServiceAccount;
		}

		private SysRemoteDatabase(IDataReader dataReader) : base()
		{
			// The bool returned by FromDataReader is discarded here.
			this.FromDataReader(dataReader);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Column order is 0 id, 1 name, 2 data source id, 3 federated flag. A NULL column leaves
		/// that property at its current value.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				this.RemoteDatabaseId = dataReader.GetInt32(0);
			}

			if (!dataReader.IsDBNull(1))
			{
				this.RemoteDatabaseName = dataReader.GetString(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				this.DataSourceId = dataReader.GetInt32(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				this.FederatedServiceAccount = dataReader.GetBoolean(3);
			}
            // Reads exactly one row per entry: advances the reader and returns true when no row is
            // left, false when another row is waiting.
            return !dataReader.Read();
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (entry as SysRemoteDatabase == null)
			{
				differenceFields = null;
				return false;
			}
			SysRemoteDatabase typedEntry = entry as SysRemoteDatabase;

			List<SchemaDifferenceField> fieldDifferences = null;
			bool isSame = true;

			// The data source is compared by name, resolved in each entry's own container, so
			// differing ids across databases do not count as a difference. The remote database
			// name and id are not compared.
			string dataSourceName = this.Container.GetClassedObjectName(DatabaseObjectClass.ExternalDataSource, this.DataSourceId);
			string typedEntryDataSourceName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ExternalDataSource, typedEntry.DataSourceId);
			if (!ComparisonHelper.CompareString(dataSourceName, typedEntryDataSourceName, options.UseCaseSensitiveMatching))
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("DataSourceId", "data_source_id", dataSourceName, typedEntryDataSourceName, FieldDifferenceType.MainEntry));
				isSame = false;
			}

			if (this.FederatedServiceAccount != typedEntry.FederatedServiceAccount)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("FederatedServiceAccount", "federated_service_account", this.FederatedServiceAccount.ToString(), typedEntry.FederatedServiceAccount.ToString(), FieldDifferenceType.MainEntry));
				isSame = false;
			}

			// Stays null when nothing differs.
			differenceFields = fieldDifferences;
			return isSame;
		}
		#endregion

		#region Abstract property overrides
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> referencedObjects = new List<SysEntry>();

				// The data source is the only reference reported, and only when it resolves.
				SysEntry dataSource = this.Container.GetClassedObject(DatabaseObjectClass.ExternalDataSource, this.DataSourceId);
				if (dataSource != null)
				{
					referencedObjects.Add(dataSource);
				}

				return referencedObjects;
			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}

		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return this.RemoteDatabaseId;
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
				return this.RemoteDatabaseName;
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
				return 0;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.RemoteDatabase;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.RemoteDatabase;
			}
		}

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2016;
			}
		}
		#endregion

		#region Abstract method overrides
		/// <summary>
		/// Reports this entry's script as not runnable inside a transaction.
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion ServerVersion)
		{
			return false;
		}
		#endregion

		#region Abstract property overrides
		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Remote Database";
			}
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Remote Databases";
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.RemoteArchiveDatabase;
			}
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
		#endregion
	}
}
