using GarbeNix.Common;

namespace GarbeNix.SqlEditor.Refactoring {
	/// <summary>
	/// Enumerates the options for how keyword casing should be implemented when generating a script.
	/// </summary>
	public enum KeywordCasing { Lowercase, Uppercase, PascalCase }
}
