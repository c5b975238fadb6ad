namespace GarbeNix.DocumentGen.Enumerations
{
	/// <summary>
	/// Specifies possible syntax highlighting styles for text spans.
	/// </summary>
	public enum HighlightingStyle
	{
		/// <summary>
		/// The highlighting style is unknown.
		/// </summary>
		Unknown,

		/// <summary>
		/// The text span is a keyword and should be formatted accordingly.
		/// </summary>
		Keyword,

		/// <summary>
		/// The text span is a function and should be formatted accordingly.
		/// </summary>
		Function,

		/// <summary>
		/// The text span is an operator and should be formatted accordingly.
		/// </summary>
		Operator,

		/// <summary>
		/// The text span is a comment and should be formatted accordingly.
		/// </summary>
		Comment,

		/// <summary>
		/// The text span is an identifier and should be formatted accordingly.
		/// </summary>
		Identifier,

		/// <summary>
		/// The text span is a string and should be formatted accordingly.
		/// </summary>
		String,

		/// <summary>
		/// The text span is a number and should be formatted accordingly.
		/// </summary>
		Number,

		/// <summary>
		/// The text span is plain text that is written without any formatting.
		/// </summary>
		OutlineText,
	}
}
