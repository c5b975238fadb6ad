/*
 * An immutable pair of an abbreviation (Find) and the text that replaces it; the two-argument
 * constructor leaves IsForTabExpansionOnly false.
 */
namespace GarbeNix.SqlEditor.EditorServices
{
	public class AutoReplaceEntry
	{
		public AutoReplaceEntry(string find, string replace)
			: this(find, replace, false)
		{

		}

		public AutoReplaceEntry(string find, string replace, bool isForTabExpansionOnly)
		{
			Find = find;
			Replacement = replace;
			IsForTabExpansionOnly = isForTabExpansionOnly;
		}

		public string Find { get; private set; }

		public string Replacement { get; private set; }

		public bool IsForTabExpansionOnly { get; private set; }
	}
}
