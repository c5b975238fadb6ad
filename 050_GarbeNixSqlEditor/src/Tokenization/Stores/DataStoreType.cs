using GarbeNix.Common;

namespace GarbeNix.SqlEditor.Tokenization.Stores {
	/// <summary>
	/// The roles a table source can play within a statement.
	/// </summary>
	public enum DataStoreType {
		DeleteTarget,
		UpdateTarget,
		InsertTarget,

		MergeTarget,
		MergeSource,
		ForeignKeyTarget,

		/// <summary>
		/// A plain source that read queries draw data from.
		/// </summary>
		Source,
		VirtualSource,
		SubQuery,

		Cte,
		CteReference,
		CteSource,
		MergeSourceSubQuery,
		OutputIntoTarget,
		SelectProducedColumns,

		// This is used to enumerate; do not use.
		Maximum,
	}
}
