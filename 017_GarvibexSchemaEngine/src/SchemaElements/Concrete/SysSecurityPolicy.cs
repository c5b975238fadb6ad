/*
 * Models a row-level security policy and its predicates as a schema entry that is loaded from a
 * reader, compared with another policy, and scripted as CREATE or DROP SECURITY POLICY.
 * FromDataReader reads the policy columns and then keeps consuming consecutive rows with the same
 * object id, one predicate per row, so the rows must arrive grouped by policy. Predicate targets
 * are stored as ids and resolved through the shared Container. Script uses them to skip unresolved
 * targets, and IsEqualTo uses them to pair predicates by sorting on the resolved target names.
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
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[Localizable(false)]
	[Serializable]
	public class SysSecurityPolicy : SysEntry
	{
		#region Public Methods
		/// <summary>
		/// Only Drop and Create produce text; any other generation type returns an empty script
		/// with an empty warning list.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentNullException("options");
			}
			StringBuilder sprocScript = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

			switch (generationType)
			{
				case ScriptGenerationType.Drop:
					sprocScript.Append("DROP SECURITY POLICY ");
					sprocScript.Append(this.ObjectQualifiedName);
					break;
				case ScriptGenerationType.Create:
					sprocScript.Append("CREATE SECURITY POLICY ").AppendLine(this.ObjectQualifiedName);
					// Predicates whose target does not resolve emit nothing and raise no warning.
					// Example: with predicates A, B, C where only C's target is missing, A ends
					// with a comma, B is treated as last because only C follows it, and C is
					// skipped. If no target resolves, the statement has no ADD clauses at all.
					for (int i = 0; i < SecurityPredicates.Count; i++)
					{
						SysSecurityPredicate pred = SecurityPredicates[i];
						// isLast is true when no later predicate has a resolvable target, so the
						// last emitted clause never keeps a trailing comma.
						bool isLast = !SecurityPredicates.Skip(i + 1).Any(p => this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, p.TargetObjectId) != null);
						SysEntry targetObject = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, pred.TargetObjectId);

						if (targetObject != null)
						{
							sprocScript.Append("  ADD ").Append(pred.PredicateType.GetSql()).Append(" PREDICATE ").AppendLine(pred.PredicateDefinition.RemoveEqualisedBrackets());
							sprocScript.Append("   ON ").Append(targetObject.ObjectQualifiedName);
							// The operation suffix is written only for block predicates whose
							// operation is not All, so filter predicates never carry one.
							if (pred.Operation != OperationType.All && pred.PredicateType == PredicateType.Block)
							{
								sprocScript.Append(" ").Append(pred.Operation.GetSql());
							}

							if (!isLast)
							{
								sprocScript.Append(",");
							}
							sprocScript.AppendLine();
						}
					}

					// The WITH clause is always written, with STATE taken from IsEnabled and
					// SCHEMABINDING from IsSchemaBound.
					sprocScript.Append("WITH (STATE = ").Append(this.IsEnabled ? "ON" : "OFF").AppendLine(",")
						.Append("      SCHEMABINDING = ").Append(this.IsSchemaBound ? "ON" : "OFF").Append(")");
					// NOT FOR REPLICATION goes on its own line after the WITH clause and before
					// the closing semicolon.
					if (this.IsNotForReplication)
					{
						sprocScript.AppendLine();
						sprocScript.Append("NOT FOR REPLICATION");
					}
					sprocScript.Append(";");
					break;
			}
			return new ScriptStorage(new string[] { sprocScript.ToString() }, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder presenceCheckQueryBuilder = new StringBuilder(128);
			presenceCheckQueryBuilder.Append("SELECT * FROM [sys].[security_policies] WHERE ");
			presenceCheckQueryBuilder.Append("[name] = '");
			// The policy is matched on its name alone, without its schema id.
			presenceCheckQueryBuilder.Append(this.Name.Replace("'", "''"));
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
		public string Name { get; set; }
		public int ObjectId { get; set; }
		public int PrincipalId { get; set; }
		public int SchemaId { get; set; }
		public bool IsEnabled { get; set; }
		public bool IsNotForReplication { get; set; }
		public bool UsesDatabaseCollation { get; set; }
		public bool IsSchemaBound { get; set; }
		/// <summary>
		/// Never null after either public constructor, because both set it up through the default
		/// constructor.
		/// </summary>
		public List<SysSecurityPredicate> SecurityPredicates { get; set; }
		#endregion

		#region Constructors
		public SysSecurityPolicy() : base()
		{
			this.SecurityPredicates = new List<SysSecurityPredicate>();
		}

		/// <summary>
		/// Chaining to this() creates the predicate list. Each predicate is then copied with
		/// SysSecurityPredicate's copy constructor, so the new policy holds its own predicate
		/// objects.
		/// </summary>
		public SysSecurityPolicy(SysSecurityPolicy sourceObject) : this()
		{
			this.Container = sourceObject.Container;
			this.Name = sourceObject.Name;
			this.ObjectId = sourceObject.ObjectId;
			this.PrincipalId = sourceObject.PrincipalId;
			this.SchemaId = sourceObject.SchemaId;
			this.IsEnabled = sourceObject.IsEnabled;
			this.IsNotForReplication = sourceObject.IsNotForReplication;
			this.UsesDatabaseCollation = sourceObject.UsesDatabaseCollation;
			this.IsSchemaBound = sourceObject.IsSchemaBound;

			for (int i = 0; i < sourceObject.SecurityPredicates.Count; i++)
			{
				this.SecurityPredicates.Add(new SysSecurityPredicate(sourceObject.SecurityPredicates[i]));
			}
		}

		/// <summary>
		/// Chaining to this() ensures the list exists before FromDataReader appends predicates to
		/// it.
		/// </summary>
		private SysSecurityPolicy(IDataReader dataReader) : this()
		{
			this.FromDataReader(dataReader);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Columns 0 to 7 hold the policy fields, and a NULL column keeps the current value. The
		/// same row also carries one predicate, which SysSecurityPredicate reads from its own
		/// columns.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				this.Name = dataReader.GetString(0);
			}

			if (!dataReader.IsDBNull(1))
			{
				this.ObjectId = dataReader.GetInt32(1);
			}

			if (!dataReader.IsDBNull(2))
			{
				this.PrincipalId = dataReader.GetInt32(2);
			}

			if (!dataReader.IsDBNull(3))
			{
				this.SchemaId = dataReader.GetInt32(3);
			}

			if (!dataReader.IsDBNull(4))
			{
				this.IsEnabled = dataReader.GetBoolean(4);
			}

			if (!dataReader.IsDBNull(5))
			{
				this.IsNotForReplication = dataReader.GetBoolean(5);
			}

			if (!dataReader.IsDBNull(6))
			{
				this.UsesDatabaseCollation = dataReader.GetBoolean(6);
			}

			if (!dataReader.IsDBNull(7))
			{
				this.IsSchemaBound = dataReader.GetBoolean(7);
			}

			SysSecurityPredicate tempPredicate = new SysSecurityPredicate();
			tempPredicate.FromDataReader(dataReader);
			// Rows whose predicate part is not valid add only the policy fields, which leaves the
			// list shorter than the row count.
			if (tempPredicate.IsValid)
			{
				SecurityPredicates.Add(tempPredicate);
			}
			// Column 1 is the policy's object id, used to decide which of the following rows still
			// belong to this policy.
			int objectId = dataReader.GetInt32(1);
			
			// Example: rows for ids 10, 10, 11 give this policy two predicates. The loop then
			// returns false with the reader on the id 11 row, so the next entry can start from it.
			// It returns true only when the reader runs out.
			while (dataReader.Read())
			{
				if (dataReader.GetInt32(1) == objectId)
				{
					tempPredicate = new SysSecurityPredicate();
					tempPredicate.FromDataReader(dataReader);
					if (tempPredicate.IsValid)
					{
						SecurityPredicates.Add(tempPredicate);
					}
				}
				else
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Compares the enabled flag and the replication, collation and schema binding flags, each
		/// subject to its ignore option, and then the predicates. Name, schema and principal are
		/// not compared here.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (entry == null || !(entry is SysSecurityPolicy))
			{
				differenceFields = null;
				return false;
			}

			SysSecurityPolicy typedEntry = entry as SysSecurityPolicy;
			List<SchemaDifferenceField> fieldDifferences = null;
			bool isSame = true;

			if (this.IsEnabled != typedEntry.IsEnabled)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("IsEnabled", "is_enabled", this.IsEnabled.ToString(), typedEntry.IsEnabled.ToString(), FieldDifferenceType.MainEntry));
				isSame = false;
			}

			if (!options.IgnoreNotForReplication && this.IsNotForReplication != typedEntry.IsNotForReplication)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("IsNotForReplication", "is_not_for_replication", this.IsNotForReplication.ToString(), typedEntry.IsNotForReplication.ToString(), FieldDifferenceType.MainEntry));
				isSame = false;
			}

			if (!options.IgnoreCollations && this.UsesDatabaseCollation != typedEntry.UsesDatabaseCollation)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("UsesDatabaseCollation", "uses_database_collation", this.UsesDatabaseCollation.ToString(), typedEntry.UsesDatabaseCollation.ToString(), FieldDifferenceType.MainEntry));
				isSame = false;
			}

			if (!options.IgnoreSchemaBinding && this.IsSchemaBound != typedEntry.IsSchemaBound)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", this.IsSchemaBound.ToString(), typedEntry.IsSchemaBound.ToString(), FieldDifferenceType.MainEntry));
				isSame = false;
			}

			// When the counts differ, only the count difference is reported and the predicates are
			// not paired.
			if (this.SecurityPredicates.Count != typedEntry.SecurityPredicates.Count)
			{
				if (fieldDifferences == null)
				{
					fieldDifferences = new List<SchemaDifferenceField>();
				}
				fieldDifferences.Add(new SchemaDifferenceField("Predicate Count", "Predicate Count", this.SecurityPredicates.Count.ToString(CultureInfo.CurrentCulture), typedEntry.SecurityPredicates.Count.ToString(CultureInfo.CurrentCulture), FieldDifferenceType.SubEntryCount));
				isSame = false;
			}
			else
			{
				// Both lists are sorted by target name, each resolved in its own container, so
				// pairing ignores storage order and object ids. Example: this [T2, T1] and other
				// [T1, T2] pair T1 with T1 and T2 with T2. OrderBy is stable, so predicates with
				// the same target keep their order.
				List<SysSecurityPredicate> sortedThisSecPreds = this.SecurityPredicates
					.OrderBy(x => this.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, x.TargetObjectId))
					.ToList();
				List<SysSecurityPredicate> sortedEntrySecPreds = typedEntry.SecurityPredicates
					.OrderBy(x => typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, x.TargetObjectId))
					.ToList();

				for (int i = 0; i < sortedThisSecPreds.Count; i++)
				{
					SysSecurityPredicate thisSecPred = sortedThisSecPreds[i];
					SysSecurityPredicate entrySecPred = sortedEntrySecPreds[i];

					string thisObjectName = this.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, thisSecPred.TargetObjectId);
					string entryObjectName = typedEntry.Container.GetClassedObjectName(DatabaseObjectClass.ObjectOrColumn, entrySecPred.TargetObjectId);

					if (!ComparisonHelper.CompareString(thisObjectName, entryObjectName, options.UseCaseSensitiveMatching))
					{
						if (fieldDifferences == null)
						{
							fieldDifferences = new List<SchemaDifferenceField>();
						}
						// The sub-object index in the field name is the position after sorting,
						// not the original list position.
						fieldDifferences.Add(new SchemaDifferenceField("TargetObjectId (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "target_object_id (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisObjectName, entryObjectName, FieldDifferenceType.SubEntry));
						isSame = false;
					}

					if (!ComparisonHelper.CompareString(thisSecPred.PredicateDefinition, entrySecPred.PredicateDefinition, options.UseCaseSensitiveMatching))
					{
						if (fieldDifferences == null)
						{
							fieldDifferences = new List<SchemaDifferenceField>();
						}
						fieldDifferences.Add(new SchemaDifferenceField("PredicateDefinition (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "predicate_definition (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisSecPred.PredicateDefinition, entrySecPred.PredicateDefinition, FieldDifferenceType.SubEntry));
						isSame = false;
					}

					if (thisSecPred.PredicateType != entrySecPred.PredicateType)
					{
						if (fieldDifferences == null)
						{
							fieldDifferences = new List<SchemaDifferenceField>();
						}
						fieldDifferences.Add(new SchemaDifferenceField("PredicateType (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "predicate_type (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisSecPred.PredicateType.ToString(), entrySecPred.PredicateType.ToString(), FieldDifferenceType.SubEntry));
						isSame = false;
					}

					if (thisSecPred.Operation != entrySecPred.Operation)
					{
						if (fieldDifferences == null)
						{
							fieldDifferences = new List<SchemaDifferenceField>();
						}
						fieldDifferences.Add(new SchemaDifferenceField("Operation (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", "operation (SubObject " + i.ToString(CultureInfo.CurrentCulture) + ")", thisSecPred.Operation.ToString(), entrySecPred.Operation.ToString(), FieldDifferenceType.SubEntry));
						isSame = false;
					}
				}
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

				// Schema and owner principal are reported as references whenever they resolve.
				SysEntry schema = this.Container.GetClassedObject(DatabaseObjectClass.Schema, this.SchemaId);
				if (schema != null)
				{
					referencedObjects.Add(schema);
				}

				SysEntry principal = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, this.PrincipalId);
				if (principal != null)
				{
					referencedObjects.Add(principal);
				}

				// The HashSet removes duplicate target ids, so a table with several predicates is
				// listed once. Unresolved targets are dropped.
				foreach (int objId in new HashSet<int>(SecurityPredicates.Select(x => x.TargetObjectId)))
				{
					SysEntry targetObject = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, objId);
					if (targetObject != null)
					{
						referencedObjects.Add(targetObject);
					}
				}

				return referencedObjects;

			}
		}

		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				// A security policy has no parent object.
				return null;
			}
		}

		[XmlIgnore]
		public override int ObjectMajorId
		{
			get
			{
				return this.ObjectId;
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
				return this.Name;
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
				return this.SchemaId;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return this.PrincipalId;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				// The same object class is used to resolve predicate targets, so policies and
				// their targets share one id space in the Container.
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.SecurityPolicy;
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
		/// Reports this entry's script as runnable inside a transaction.
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion ServerVersion)
		{
			return true;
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
				return "Security Predicate";
			}
		}

		[XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Security Predicates";
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SecurityPolicy;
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
				// The owner and schema are the stored PrincipalId and SchemaId, which are also
				// exposed through ObjectPrincipalId and ObjectSchemaId.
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
	}
}
