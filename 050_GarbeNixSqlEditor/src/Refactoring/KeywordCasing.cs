using GarbeNix.Common;

namespace GarbeNix.SqlEditor.Options {
	/// <summary>
	/// Enumerates the options for how keyword casing should be implemented when generating a script.
	/// </summary>
	public enum KeywordCasing { Lowercase, Uppercase, PascalCase }
}
