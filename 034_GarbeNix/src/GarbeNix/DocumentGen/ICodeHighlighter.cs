using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
	/// <summary>
	/// Interface for defining how to process <see cref="T:GarbeNix.DocumentGen.CodeSegment"/>s.
	/// </summary>
	/// <remarks>
	/// Implementers of this interface are to be identified by their string value, which is compared
	/// case-insensitively by the builtin renderers.
	/// </remarks>
	/// <seealso cref="RenderState.CodeHighlighters"/>
	/// <seealso cref="CodeSegment.HighlighterIdentifier"/>
	public interface ICodeHighlighter
	{
		/// <summary>
		/// Gets the type identifier for the current highlighter.
		/// </summary>
		[Localizable(false)]
		string TypeIdentifier { get; }

		/// <summary>
		/// Returns an enumerable collection of <see cref="TextSpan"/>s with formatting derived from the given <paramref name="input"/>.
		/// </summary>
		/// <param name="input">The text to format.</param>
		/// <returns>
		/// An enumerable collection of text spans containing text and formatting information.
		/// </returns>
		IEnumerable<TextSpan> GetFormattedTextSpans(string input);
	}
}
