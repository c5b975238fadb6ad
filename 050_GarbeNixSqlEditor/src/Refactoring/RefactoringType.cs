using System.Windows;
using GarbeNix.Common;

namespace GarbeNix.SqlEditor.Refactoring {
	/// <summary>
	/// The types of refactorings that are available within the Sql editor.
	/// </summary>
	public enum RefactoringType {
		/// <summary>
		/// Each value names one refactoring the editor can offer; adding a value adds a kind that
		/// callers may need to handle.
		/// </summary>
		ExpandWildcards,
		AutoAlias,
		ResolveSynonym,
		ResolveColumn,
		ChooseAmbiguousColumn,
		RenameTemporaryTable,
		RenameVariable,
		RenameAlias,
		RenameCte,
		SubQueryOperation,
	}
}
