using GarbeNix.Common;

namespace GarbeNix.SqlEditor.Tokenization.Entities {
	/// <summary>
	/// The various types of tabular entities that are contained within a batch.
	/// </summary>
	public enum TabularEntityType {
		/// <summary>
		/// Temporary database tables.
		/// </summary>
		TemporaryTable,

		/// <summary>
		/// Table variables.
		/// </summary>
		TableVariable,

		/// <summary>
		/// Table type variables.
		/// </summary>
		TableTypeVariable,
	}
}
