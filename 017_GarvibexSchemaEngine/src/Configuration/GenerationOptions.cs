using System;

namespace Garvibex.SchemaEngine.Configuration
{
	/// <summary>
	/// Settings for script generation. Every switch is off by default; the batch separator is GO.
	/// </summary>
	[Serializable]
	public class GenerationOptions
	{
		public GenerationOptions()
		{
			BatchSeparator = "GO";
		}

		/// <summary>
		/// The batch separator written between batches.
		/// </summary>
		public string BatchSeparator { get; set; }

		/// <summary>
		/// Allow system named constraints.
		/// </summary>
		public bool AllowSystemNamedConstraints { get; set; }

		/// <summary>
		/// Always load definable objects direct from server.
		/// </summary>
		public bool AlwaysLoadDefinableObjectsDirectFromServer { get; set; }

		/// <summary>
		/// Always specify collation.
		/// </summary>
		public bool AlwaysSpecifyCollation { get; set; }

		/// <summary>
		/// Auto create files for file groups.
		/// </summary>
		public bool AutoCreateFilesForFileGroups { get; set; }

		/// <summary>
		/// Do not warn about unsafe assemblies.
		/// </summary>
		public bool DoNotWarnAboutUnsafeAssemblies { get; set; }

		/// <summary>
		/// Emit generation warnings in output sql.
		/// </summary>
		public bool EmitGenerationWarningsInOutputSql { get; set; }

		/// <summary>
		/// Emit table constraints in line.
		/// </summary>
		public bool EmitTableConstraintsInLine { get; set; }

		/// <summary>
		/// Fix object names in definable objects.
		/// </summary>
		public bool FixObjectNamesInDefinableObjects { get; set; }

		/// <summary>
		/// Is azure target.
		/// </summary>
		public bool IsAzureTarget { get; set; }

		/// <summary>
		/// Keep trigger order.
		/// </summary>
		public bool KeepTriggerOrder { get; set; }

		/// <summary>
		/// Replace user defined sql types with base types.
		/// </summary>
		public bool ReplaceUserDefinedSqlTypesWithBaseTypes { get; set; }

		/// <summary>
		/// Suppress print statements.
		/// </summary>
		public bool SuppressPrintStatements { get; set; }

		/// <summary>
		/// Use object presence checks.
		/// </summary>
		public bool UseObjectPresenceChecks { get; set; }

		/// <summary>
		/// Use online index building.
		/// </summary>
		public bool UseOnlineIndexBuilding { get; set; }

		/// <summary>
		/// Use store and restore for clr type alterations.
		/// </summary>
		public bool UseStoreAndRestoreForClrTypeAlterations { get; set; }

		/// <summary>
		/// Use transacted schema modification sql.
		/// </summary>
		public bool UseTransactedSchemaModificationSql { get; set; }
	}
}
