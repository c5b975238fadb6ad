using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.CodeDom.Compiler;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	#region class SysPrimaryKeyConstraint

	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysPrimaryKeyConstraint : SysConstraint, IIndexObject
	{
		#region private variables

		string _name = string.Empty;

		int _objectID;
		int _principalID;
		int _schemaID;
		int _parentObjectID;
		int _uniqueIndexID;
		bool _isSystemNamed;
		bool _isTableConstraint;

		List<SysPrimaryKeyConstraintColumn> _primaryKeyConstraintColumns = new List<SysPrimaryKeyConstraintColumn>();
		#endregion

		#region IIndexObject Members

		[XmlIgnore]
		public IEnumerable<SysIndexColumn> IndexedColumns
		{
			get
			{
				return (from spkcc in _primaryKeyConstraintColumns
						select new SysIndexColumn()
						{
							ColumnID = spkcc.ColumnID,
							IndexColumnID = spkcc.IndexColumnID,
							IsDescendingKey = spkcc.IsDescendingKey,
							IsIncludedColumn = spkcc.IsIncludedColumn,
							KeyOrdinal = spkcc.KeyOrdinal,
							PartitionOrdinal = spkcc.PartitionOrdinal
						});
			}
		}

		[XmlIgnore]
		public IEnumerable<SysColumn> IndexedObjectColumns
		{
			get
			{
				foreach (SysPrimaryKeyConstraintColumn spkcc in _primaryKeyConstraintColumns)
				{
					SysColumn column = Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID, spkcc.ColumnID) as SysColumn;
					if (column != null)
					{
						yield return column;
					}
				}
				yield break;
			}
		}

		#endregion

		#region public properties


		[XmlIgnore]
		internal override string ConstraintSignature
		{
			get
			{
				StringBuilder sb = new StringBuilder(1024);
				sb.Append("PK");

				_primaryKeyConstraintColumns.Sort();
				foreach (SysPrimaryKeyConstraintColumn spkcc in _primaryKeyConstraintColumns)
				{
					sb.Append(this.Container.GetColumnName(_parentObjectID, spkcc.ColumnID).DelimitSqlIdentifier());
					sb.Append(spkcc.IsDescendingKey ? "D" : "A");
					sb.Append(spkcc.PartitionOrdinal > 0 ? "P" : "S");
				}

				SysIndexObject index = this.Container.GetIndex(_parentObjectID, _uniqueIndexID);
				if (index is SysIndex)
				{
					SysIndex sysIndex = index as SysIndex;
					sb.Append(sysIndex.IsClustered ? "C" : "N");
				}
				else
				{
					sb.Append("N");
				}

				return sb.ToString();
			}
		}

		public override string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		public override int ObjectId
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		public override int PrincipalId
		{
			get { return _principalID; }
			set { _principalID = value; }
		}

		public override int SchemaId
		{
			get { return _schemaID; }
			set { _schemaID = value; }
		}


		public int ParentObjectID
		{
			get { return _parentObjectID; }
			set { _parentObjectID = value; }
		}

		public int UniqueIndexID
		{
			get { return _uniqueIndexID; }
			set { _uniqueIndexID = value; }
		}

		public bool IsSystemNamed
		{
			get { return _isSystemNamed; }
			set { _isSystemNamed = value; }
		}

		public bool IsTableConstraint
		{
			get { return _isTableConstraint; }
			set { _isTableConstraint = value; }
		}

		public List<SysPrimaryKeyConstraintColumn> PrimaryKeyConstraintColumns
		{
			get { return _primaryKeyConstraintColumns; }
			set { _primaryKeyConstraintColumns = value; }
		}
		#endregion

		#region constructors

		public SysPrimaryKeyConstraint() { }

		public SysPrimaryKeyConstraint(SysPrimaryKeyConstraint SourceObject)
		{
			//Copy all of the source variables
			this.Container = SourceObject.Container;
			this._name = SourceObject.Name;
			this._objectID = SourceObject.ObjectId;
			this._principalID = SourceObject.PrincipalId;
			this._schemaID = SourceObject.SchemaId;
			this._parentObjectID = SourceObject.ParentObjectID;
			this._uniqueIndexID = SourceObject.UniqueIndexID;
			this._isSystemNamed = SourceObject.IsSystemNamed;
			this._isTableConstraint = SourceObject.IsTableConstraint;

			for (int x = 0; x < SourceObject.PrimaryKeyConstraintColumns.Count; x++)
			{
				this._primaryKeyConstraintColumns.Add(new SysPrimaryKeyConstraintColumn(SourceObject.PrimaryKeyConstraintColumns[x]));
			}
		}

		//Used by the list management
		SysPrimaryKeyConstraint(System.Data.IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}

		#endregion

		//Fills in the variables
		public override bool FromDataReader(System.Data.IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0)) { this._name = dataReader.GetString(0); }
			if (!dataReader.IsDBNull(1)) { this._objectID = dataReader.GetInt32(1); }
			if (!dataReader.IsDBNull(2)) { this._principalID = dataReader.GetInt32(2); }
			if (!dataReader.IsDBNull(3)) { this._schemaID = dataReader.GetInt32(3); }
			if (!dataReader.IsDBNull(4)) { this._parentObjectID = dataReader.GetInt32(4); }
			if (!dataReader.IsDBNull(5)) { this._uniqueIndexID = dataReader.GetInt32(5); }
			if (!dataReader.IsDBNull(6)) { this._isSystemNamed = dataReader.GetBoolean(6); }
			if (!dataReader.IsDBNull(13)) { this._isTableConstraint = dataReader.GetBoolean(13); }

			//Get the PK column fields
			SysPrimaryKeyConstraintColumn spkcc1 = new SysPrimaryKeyConstraintColumn();
			spkcc1.FromDataReader(dataReader);
			if (spkcc1.IsValid)
			{
				//Add the PK field to the list
				this._primaryKeyConstraintColumns.Add(spkcc1);
			}

			//Iterate through the rest of the rows while the PK column fields are the same constraint id
			int tableID = dataReader.GetInt32(1);
			while (dataReader.Read())
			{
				//Check for end
				if (dataReader.GetInt32(1) != tableID)
				{
					//Signifies the end of the associated PK fields
					return false;
				}

				SysPrimaryKeyConstraintColumn spkcc = new SysPrimaryKeyConstraintColumn();
				spkcc.FromDataReader(dataReader);
				if (spkcc.IsValid)
				{
					//Add the PK field to the table's list of PK fields
					this._primaryKeyConstraintColumns.Add(spkcc);
				}
			}
			return true;
		}

		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysPrimaryKeyConstraint))
			{
				differenceFields = null;
				return false;
			}

			SysPrimaryKeyConstraint sourceObject = entry as SysPrimaryKeyConstraint;
			List<SchemaDifferenceField> localDiffs = null;

			bool success = true;
			if (!options.IgnoreObjectPrincipals)
			{
				string pObjName = this.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, this._principalID);
				string pSrcObjName = sourceObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, sourceObject._principalID);
				if (!ComparisonHelper.CompareString(pObjName, pSrcObjName, options.UseCaseSensitiveMatching))
				{
					if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
					localDiffs.Add(new SchemaDifferenceField("PrincipalID", "principal_id", pObjName, pSrcObjName, FieldDifferenceType.MainEntry));
					success = false;
				}
			}

			string schemaName = this.Container.GetClassedObjectName(DatabaseObjectClass.Schema, this._schemaID);
			string schemaSrcName = sourceObject.Container.GetClassedObjectName(DatabaseObjectClass.Schema, sourceObject._schemaID);
			if (!ComparisonHelper.CompareString(schemaName, schemaSrcName, options.UseCaseSensitiveMatching))
			{
				if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
				localDiffs.Add(new SchemaDifferenceField("SchemaID", "schema_id", schemaName, schemaSrcName, FieldDifferenceType.MainEntry));
				success = false;
			}

			string parentName = this.Container.GetQualifiedObjectName(this._parentObjectID);
			string parentSrcName = sourceObject.Container.GetQualifiedObjectName(sourceObject._parentObjectID);
			if (!ComparisonHelper.CompareString(parentName, parentSrcName, options.UseCaseSensitiveMatching))
			{
				if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
				localDiffs.Add(new SchemaDifferenceField("ParentObjectID", "parent_object_id", parentName, parentSrcName, FieldDifferenceType.MainEntry));
				success = false;
			}

			if (!options.IgnoreKeyIndexProperties && _uniqueIndexID > 0 && sourceObject._uniqueIndexID > 0)
			{
				SysIndexObject thisIndex = this.Container.GetIndex(_parentObjectID, _uniqueIndexID);
				SysIndexObject sourceIndex = sourceObject.Container.GetIndex(sourceObject._parentObjectID, sourceObject._uniqueIndexID);
				if (thisIndex != null && sourceIndex != null)
				{
					IList<SchemaDifferenceField> df;
					if (!thisIndex.IsEqualTo(sourceIndex, options, additionalDifferences, out df))
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.AddRange(df);
						success = false;
					}
				}
				else
				{
					if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
					localDiffs.Add(new SchemaDifferenceField("UniqueIndexID", "unique_index_id", thisIndex != null ? thisIndex.Name : "Not Found", sourceIndex != null ? sourceIndex.Name : "Not Found", FieldDifferenceType.MainEntry));
					success = false;
				}
			}

			if (this._primaryKeyConstraintColumns.Count != sourceObject._primaryKeyConstraintColumns.Count)
			{
				if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
				localDiffs.Add(new SchemaDifferenceField("Column Count", "Column Count", this._primaryKeyConstraintColumns.Count.ToString(), sourceObject._primaryKeyConstraintColumns.Count.ToString(), FieldDifferenceType.SubEntryCount));
				success = false;
			}
			else
			{
				this._primaryKeyConstraintColumns.Sort();
				sourceObject._primaryKeyConstraintColumns.Sort();
				for (int cnt = 0; cnt < this._primaryKeyConstraintColumns.Count; cnt++)
				{
					SysPrimaryKeyConstraintColumn thisSpkcc = this._primaryKeyConstraintColumns[cnt];
					SysPrimaryKeyConstraintColumn srcSpkcc = sourceObject._primaryKeyConstraintColumns[cnt];

					string thisColName = this.Container.GetColumnName(this._parentObjectID, thisSpkcc.ColumnID);
					string sourceColName = sourceObject.Container.GetColumnName(sourceObject._parentObjectID, srcSpkcc.ColumnID);

					if (!ComparisonHelper.CompareString(thisColName, sourceColName, options.UseCaseSensitiveMatching))
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.Add(new SchemaDifferenceField("ColumnID (SubObject " + cnt + ")", "column_id (SubObject " + cnt + ")", thisColName, sourceColName, FieldDifferenceType.SubEntry));
						success = false;
					}

					if (thisSpkcc.KeyOrdinal != srcSpkcc.KeyOrdinal)
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.Add(new SchemaDifferenceField("KeyOrdinal (SubObject " + cnt + ")", "key_ordinal (SubObject " + cnt + ")", thisSpkcc.KeyOrdinal.ToString(), srcSpkcc.KeyOrdinal.ToString(), FieldDifferenceType.SubEntry));
						success = false;
					}

					if (!options.IgnoreKeyAscendency && thisSpkcc.IsDescendingKey != srcSpkcc.IsDescendingKey)
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.Add(new SchemaDifferenceField("IsDescendingKey (SubObject " + cnt + ")", "is_descending_key (SubObject " + cnt + ")", thisSpkcc.IsDescendingKey.ToString(), srcSpkcc.IsDescendingKey.ToString(), FieldDifferenceType.SubEntry));
						success = false;
					}

					if (!options.IgnoreIndexColumnInclusion && thisSpkcc.IsIncludedColumn != srcSpkcc.IsIncludedColumn)
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.Add(new SchemaDifferenceField("IsIncludedColumn (SubObject " + cnt + ")", "is_included_column (SubObject " + cnt + ")", thisSpkcc.IsIncludedColumn.ToString(), srcSpkcc.IsIncludedColumn.ToString(), FieldDifferenceType.SubEntry));
						success = false;
					}

					if (!options.IgnorePartitioning && thisSpkcc.PartitionOrdinal != srcSpkcc.PartitionOrdinal)
					{
						if (localDiffs == null) { localDiffs = new List<SchemaDifferenceField>(); }
						localDiffs.Add(new SchemaDifferenceField("PartitionOrdinal (SubObject " + cnt + ")", "partition_ordinal (SubObject " + cnt + ")", thisSpkcc.PartitionOrdinal.ToString(), srcSpkcc.PartitionOrdinal.ToString(), FieldDifferenceType.SubEntry));
						success = false;
					}
				}
			}

			differenceFields = localDiffs;
			return success;
		}


		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> dbEntries = new List<SysEntry>();
				SysEntry principal = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this._principalID);
				if (principal != null)
				{
					dbEntries.Add(principal);
				}
				SysEntry schema = this.Container.GetClassedObject(DatabaseObjectClass.Schema, this._schemaID);
				if (schema != null)
				{
					dbEntries.Add(schema);
				}
				SysEntry parent = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, this._parentObjectID);
				if (parent != null)
				{
					dbEntries.Add(parent);

					//Check to see if the parent table has any clustered indexes --  if so, they will
					//be dependencies of the PK constraint
					string thisKey = this.Key;
					if (parent is SysTable)
					{
						SysTable pTable = (SysTable)parent;
						foreach (SysIndexObject index in pTable.Indexes)
						{
							if (index.IndexId == 1 && index.Key != thisKey)
							{
								dbEntries.Add(index);
							}
						}
					}
				}
				SysIndexObject uIndex = this.Container.GetIndex(this._parentObjectID, this._uniqueIndexID);
				if (uIndex != null)
				{
					dbEntries.AddRange(uIndex.ReferencedObjectsInternal);
				}
				return dbEntries;
			}
		}


		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get { return Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, this._parentObjectID); }
		}

		#region SysEntry implementation

		[XmlIgnore]
		public override int ObjectMajorId
		{
			get { return _objectID; }
		}

		[XmlIgnore]
		public override int ObjectMinorId
		{
			get { return 0; }
		}

		[XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		[XmlIgnore]
		public override int ParentObjectMajorId
		{
			get { return _parentObjectID; }
		}

		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get { return _schemaID; }
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get { return _principalID; }
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.ObjectOrColumn; }
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.PrimaryKeyConstraint; }
		}

		[XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2000; }
		}

		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}


		[XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}


		[XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "Primary Key Constraint"; }
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "Primary Key Constraints"; }
		}

		[XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get { return Resources.SysPrimaryKeyConstraint; }
		}

		[XmlIgnore]
		public override bool IsComparable
		{
			get { return this._isTableConstraint && this.ParentObject != null && this.ParentObject.IsComparable; }
		}

		[XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return true;
			}
		}

		#endregion


		#region scripting functions
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			return this.Script(generationType, options, serverVersion, false);
		}


		// For inline table creation, add the inline constraint
		[Localizable(false)]
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation)
		{
			if (options == null) { throw new ArgumentException("Options must be a valid GenerationOptions structure", "options"); }

			StringBuilder sb = new StringBuilder(256);

			var scriptGenerationWarnings = new List<ScriptGenerationWarning>(0);
			List<string> scriptComponents = new List<string>();
			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					scriptComponents.Add(this.DropScript());
					break;

				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					SysEntry parentEntry = this.ParentObject;
					SysIndexObject associatedIndexObject = this.Container.GetIndex(this._parentObjectID, this._uniqueIndexID);
					if (parentEntry != null && associatedIndexObject is SysIndex)
					{
						SysIndex primaryIndex = associatedIndexObject as SysIndex;
						SysTable parentTable = parentEntry as SysTable;

						if (!forInlineTableCreation)
						{
							if (primaryIndex.IsMemoryOptimized || (parentTable != null && parentTable.IsMemoryOptimized))
							{
								// inline only
								scriptComponents.Add("-- Constraints for memory optimized objects are created in-line");
								break;
							}
						}

						StringBuilder sbColumns = new StringBuilder(1024);
						StringBuilder sbIncludedColumns = new StringBuilder(1024);

						bool addInclude = false;
						SysPrimaryKeyConstraintColumn partitioningColumn = null;
						this._primaryKeyConstraintColumns.Sort();
						foreach (SysPrimaryKeyConstraintColumn spkcc in this._primaryKeyConstraintColumns)
						{
							if (spkcc.IsIncludedColumn && !primaryIndex.IsMemoryOptimized)
							{
								// Add to include list
								addInclude = true;

								if (sbIncludedColumns.Length == 0)
								{
									sbIncludedColumns.AppendLine("INCLUDE (");
									sbIncludedColumns.Append("  ");
								}
								else
								{
									sbIncludedColumns.Append(", ");
								}

								sbIncludedColumns.Append(this.Container.GetColumnName(this._parentObjectID, spkcc.ColumnID).DelimitSqlIdentifier());
							}
							else
							{
								// Add to normal list
								sbColumns.Append(sbColumns.Length > 0 ? ", " : "  ");
								sbColumns.Append(this.Container.GetColumnName(this._parentObjectID, spkcc.ColumnID).DelimitSqlIdentifier());

                                if (!primaryIndex.IsMemoryOptimized)
                                {
				                    sbColumns.Append(spkcc.IsDescendingKey ? " DESC" : " ASC");
                                }
							}

							if (spkcc.PartitionOrdinal > 0)
							{
								partitioningColumn = spkcc;
							}
						}

						if (sbIncludedColumns.Length > 0)
						{
							sbIncludedColumns.AppendLine(string.Empty);
							sbIncludedColumns.Append(")");
						}

						if (!forInlineTableCreation)
						{
							// Alter the table (UNLESS this is used for inline constraint generation)
							sb.Append("ALTER TABLE ");
							sb.AppendLine(parentEntry.ObjectQualifiedName);
							sb.Append("ADD ");
						}

                        var constraintNameInScript = true;
                        if (!options.AllowSystemNamedConstraints || !this._isSystemNamed)
						{
							sb.Append("CONSTRAINT ");
							sb.AppendLine(this._name.DelimitSqlIdentifier());

                            constraintNameInScript = false;
						}
                        else
                        {
                            sb.AppendLine();
                        }

						sb.Append("PRIMARY KEY ");
						if (primaryIndex.IsMemoryOptimized)
						{
							sb.AppendLine("NONCLUSTERED HASH");
						}
						else
						{
							sb.AppendLine(primaryIndex.IsClustered ? "CLUSTERED" : "NONCLUSTERED");
						}
                        
                        sb.AppendLine("(");
						sb.AppendLine(sbColumns.ToString());
						sb.AppendLine(")");

						if (addInclude && !primaryIndex.IsMemoryOptimized)
						{
							if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							{
								sb.AppendLine(sbIncludedColumns.ToString());
							}
							else
							{
								scriptGenerationWarnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.SysPrimaryKeyConstraint_INCLUDED_columns_cannot_be_specified_for_versions_of_SQL_Server_prior_to_2005__INCLUDE_clause_for_primary_key_constraint__0__will_not_be_generated_, this.ObjectDesriptiveName), this));
							}
						}

						//Add the index properties
						List<string> additionalOptions;
                        sb.Append(primaryIndex.DescribeIndexOptions(serverVersion, options, true, constraintNameInScript, forInlineTableCreation, false, scriptGenerationWarnings, out additionalOptions));

						if (!options.IsAzureTarget)
						{
							//Check to see if the index is placed on a filegroup or partition scheme
							SysEntry dataSpace = this.Container.GetClassedObject(DatabaseObjectClass.DataSpace, primaryIndex.DataSpaceId);
							if (dataSpace is SysPartitionScheme)
							{
								if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
								{
									//Partition schemes are only supported for 2005 and up
									if (partitioningColumn != null)
									{
										sb.AppendLine().Append("ON ");
										sb.Append(dataSpace.ObjectName.DelimitSqlIdentifier());
										sb.Append(" (");
										sb.Append(this.Container.GetColumnName(this._parentObjectID, partitioningColumn.ColumnID).DelimitSqlIdentifier());
										sb.Append(")");
									}
								}
								else
								{
									scriptGenerationWarnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.SysPrimaryKeyConstraint_Indexes___index_supported_constraints_cannot_be_placed_on_a_partition_scheme_in_SQL_Server_versions_prior_to_2005__Unique_constraint__0__will_be_created_on_the_default_filegroup_, this.ObjectDesriptiveName), this));
								}
							}
							else if (dataSpace != null)
							{
								sb.AppendLine().Append("ON ");
								sb.Append(dataSpace.ObjectName.DelimitSqlIdentifier());
							}
						}

						// Skip this line for inline defition
						if (!forInlineTableCreation)
						{
							sb.Append(";");
						}
						scriptComponents.Add(sb.ToString());
						if (additionalOptions != null)
						{
							scriptComponents.AddRange(additionalOptions);
						}

						//Check to see if the index should be disabled
						if (primaryIndex.IsDisabled)
						{
							if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
							{
								sb.Length = 0;
								sb.Append("ALTER INDEX ");
								sb.AppendLine(associatedIndexObject.Name.DelimitSqlIdentifier());
								sb.Append("ON ");
								sb.Append(parentEntry.ObjectQualifiedName);
								sb.Append(" DISABLE;");

								scriptComponents.Add(sb.ToString());
							}
							else
							{
								scriptGenerationWarnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.SysPrimaryKeyConstraint_Indexes_cannot_be_disabled_on_SQL_Server_versions_prior_to_2005__Primary_key_constraint__0__will_be_created_in_an_enabled_state_, this.ObjectDesriptiveName), this));
							}
						}
					}
					break;
			}

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					return new ScriptStorage(scriptComponents, scriptGenerationWarnings, this, serverVersion, generationType);
				default:
					{
						SysEntry parent = this.ParentObject;
						bool ansiNulls = true;
						bool quotedIdentifier = true;

						if (parent is SysTable)
						{
							ansiNulls = (parent as SysTable).UsesAnsiNulls;
						}
						else if (parent is SysView)
						{
							SysView pView = parent as SysView;
							ansiNulls = pView.UsesAnsiNulls;
							quotedIdentifier = pView.UsesQuotedIdentifier;
						}
						return new ScriptStorage(scriptComponents, scriptGenerationWarnings, this, serverVersion, generationType, quotedIdentifier, ansiNulls);
					}
			}
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder sb = new StringBuilder(128);
            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                sb.Append("SELECT * FROM [sysobjects] ");
                sb.Append("WHERE ");
                sb.Append("[id] = OBJECT_ID(N'");
                sb.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                sb.Append("')");
                sb.Append(" AND OBJECTPROPERTY([id], 'IsPrimaryKey') = 1");
            }
            else
            {
                sb.Append("SELECT * FROM [sys].[key_constraints] ");
                sb.Append("WHERE ");
                sb.Append("[object_id] = OBJECT_ID(N'");
                sb.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                sb.Append("')");
                sb.Append(" AND OBJECTPROPERTY([object_id], 'IsPrimaryKey') = 1");
            }
			return sb.ToString();
		}

		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}
		#endregion
	}
	#endregion
}
