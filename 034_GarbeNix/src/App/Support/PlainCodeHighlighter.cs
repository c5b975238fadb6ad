using System.Collections.Generic;
using GarbeNix.DocumentGen;
using GarbeNix.DocumentGen.Enumerations;

namespace App.Support
{
    /// <summary>
    /// A code highlighter that highlights unknown text.
    /// </summary>
    internal class PlainCodeHighlighter : ICodeHighlighter
    {
        /// <summary>
        /// Gets the type identifier.
        /// </summary>
        public string TypeIdentifier
        {
            // Used when no specific language applies.
            get { return "Unknown"; }
        }

        /// <summary>
        /// Gets the formatted text spans from the specified input.
        /// </summary>
        /// <param name="input">
        /// The input.
        /// </param>
        public IEnumerable<TextSpan> GetFormattedTextSpans(string input)
        {
            // The whole input becomes one unstyled span, so nothing is coloured and the text is
            // kept unchanged.
            yield return new TextSpan(HighlightingStyle.Unknown, input);
        }
    }
}
