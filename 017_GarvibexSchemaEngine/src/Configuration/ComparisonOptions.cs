using System;

namespace Garvibex.SchemaEngine.Configuration
{
	/// <summary>
	/// Settings that decide which differences a comparison reports and how names are matched. Every option is off by default.
	/// </summary>
	[Serializable]
	public class ComparisonOptions
	{
		/// <summary>
		/// Consider column order.
		/// </summary>
		public bool ConsiderColumnOrder { get; set; }

		/// <summary>
		/// Find objects in any schema.
		/// </summary>
		public bool FindObjectsInAnySchema { get; set; }

		/// <summary>
		/// Ignore ansi nulls.
		/// </summary>
		public bool IgnoreAnsiNulls { get; set; }

		/// <summary>
		/// Ignore boundary value alignments.
		/// </summary>
		public bool IgnoreBoundaryValueAlignments { get; set; }

		/// <summary>
		/// Ignore collations.
		/// </summary>
		public bool IgnoreCollations { get; set; }

		/// <summary>
		/// Ignore column sparsity.
		/// </summary>
		public bool IgnoreColumnSparsity { get; set; }

		/// <summary>
		/// Ignore computed column persistence.
		/// </summary>
		public bool IgnoreComputedColumnPersistence { get; set; }

		/// <summary>
		/// Ignore corrected object names.
		/// </summary>
		public bool IgnoreCorrectedObjectNames { get; set; }

		/// <summary>
		/// Ignore data space default selections.
		/// </summary>
		public bool IgnoreDataSpaceDefaultSelections { get; set; }

		/// <summary>
		/// Ignore encrypted object differences.
		/// </summary>
		public bool IgnoreEncryptedObjectDifferences { get; set; }

		/// <summary>
		/// Ignore event notification broker instances.
		/// </summary>
		public bool IgnoreEventNotificationBrokerInstances { get; set; }

		/// <summary>
		/// Ignore event notification service names.
		/// </summary>
		public bool IgnoreEventNotificationServiceNames { get; set; }

		/// <summary>
		/// Ignore file group assignments.
		/// </summary>
		public bool IgnoreFileGroupAssignments { get; set; }

		/// <summary>
		/// Ignore fill factor.
		/// </summary>
		public bool IgnoreFillFactor { get; set; }

		/// <summary>
		/// Ignore full text catalogue default selection.
		/// </summary>
		public bool IgnoreFullTextCatalogueDefaultSelection { get; set; }

		/// <summary>
		/// Ignore full text index accent sensitivity.
		/// </summary>
		public bool IgnoreFullTextIndexAccentSensitivity { get; set; }

		/// <summary>
		/// Ignore full text index change tracking states.
		/// </summary>
		public bool IgnoreFullTextIndexChangeTrackingStates { get; set; }

		/// <summary>
		/// Ignore full text index stoplists.
		/// </summary>
		public bool IgnoreFullTextIndexStoplists { get; set; }

		/// <summary>
		/// Ignore identity property.
		/// </summary>
		public bool IgnoreIdentityProperty { get; set; }

		/// <summary>
		/// Ignore identity seed and increment.
		/// </summary>
		public bool IgnoreIdentitySeedAndIncrement { get; set; }

		/// <summary>
		/// Ignore index column inclusion.
		/// </summary>
		public bool IgnoreIndexColumnInclusion { get; set; }

		/// <summary>
		/// Ignore index padding.
		/// </summary>
		public bool IgnoreIndexPadding { get; set; }

		/// <summary>
		/// Ignore key ascendency.
		/// </summary>
		public bool IgnoreKeyAscendency { get; set; }

		/// <summary>
		/// Ignore key duplication ignores.
		/// </summary>
		public bool IgnoreKeyDuplicationIgnores { get; set; }

		/// <summary>
		/// Ignore key index properties.
		/// </summary>
		public bool IgnoreKeyIndexProperties { get; set; }

		/// <summary>
		/// Ignore max length.
		/// </summary>
		public bool IgnoreMaxLength { get; set; }

		/// <summary>
		/// Ignore maximum queue readers.
		/// </summary>
		public bool IgnoreMaximumQueueReaders { get; set; }

		/// <summary>
		/// Ignore not for replication.
		/// </summary>
		public bool IgnoreNotForReplication { get; set; }

		/// <summary>
		/// Ignore null on null input.
		/// </summary>
		public bool IgnoreNullOnNullInput { get; set; }

		/// <summary>
		/// Ignore nullability.
		/// </summary>
		public bool IgnoreNullability { get; set; }

		/// <summary>
		/// Ignore object execute as principals.
		/// </summary>
		public bool IgnoreObjectExecuteAsPrincipals { get; set; }

		/// <summary>
		/// Ignore object principals.
		/// </summary>
		public bool IgnoreObjectPrincipals { get; set; }

		/// <summary>
		/// Ignore page row lock allowances.
		/// </summary>
		public bool IgnorePageRowLockAllowances { get; set; }

		/// <summary>
		/// Ignore partitioning.
		/// </summary>
		public bool IgnorePartitioning { get; set; }

		/// <summary>
		/// Ignore permission sets.
		/// </summary>
		public bool IgnorePermissionSets { get; set; }

		/// <summary>
		/// Ignore precision and scale.
		/// </summary>
		public bool IgnorePrecisionAndScale { get; set; }

		/// <summary>
		/// Ignore principal logins.
		/// </summary>
		public bool IgnorePrincipalLogins { get; set; }

		/// <summary>
		/// Ignore quoted identifier.
		/// </summary>
		public bool IgnoreQuotedIdentifier { get; set; }

		/// <summary>
		/// Ignore referential actions.
		/// </summary>
		public bool IgnoreReferentialActions { get; set; }

		/// <summary>
		/// Ignore row guid col.
		/// </summary>
		public bool IgnoreRowGuidCol { get; set; }

		/// <summary>
		/// Ignore schema binding.
		/// </summary>
		public bool IgnoreSchemaBinding { get; set; }

		/// <summary>
		/// Ignore sql case.
		/// </summary>
		public bool IgnoreSqlCase { get; set; }

		/// <summary>
		/// Ignore sql comments.
		/// </summary>
		public bool IgnoreSqlComments { get; set; }

		/// <summary>
		/// Ignore sql white space.
		/// </summary>
		public bool IgnoreSqlWhiteSpace { get; set; }

		/// <summary>
		/// Ignore with check option.
		/// </summary>
		public bool IgnoreWithCheckOption { get; set; }

		/// <summary>
		/// Ignore with no check.
		/// </summary>
		public bool IgnoreWithNoCheck { get; set; }

		/// <summary>
		/// Ignore with recompile.
		/// </summary>
		public bool IgnoreWithRecompile { get; set; }

		/// <summary>
		/// Ignore xml schema collection properties.
		/// </summary>
		public bool IgnoreXmlSchemaCollectionProperties { get; set; }

		/// <summary>
		/// Use case sensitive matching.
		/// </summary>
		public bool UseCaseSensitiveMatching { get; set; }
	}
}
