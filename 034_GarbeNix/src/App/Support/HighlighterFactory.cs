namespace App.Support
{
    using System;
    using System.Linq;
    using GarbeNix.DocumentGen;

    /// <summary>
    /// Finds the code highlighter for a type identifier, compared case-insensitively; an unknown
    /// or empty identifier gives the plain highlighter.
    /// </summary>
    internal static class HighlighterFactory
    {
        private static readonly ICodeHighlighter[] Highlighters =
            {
                new CSharpCodeHighlighter(),
                new VbCodeHighlighter(),
                new XmlCodeHighlighter(),
                new SqlCodeHighlighter()
            };

        internal static ICodeHighlighter For(string typeIdentifier)
        {
            return Highlighters.FirstOrDefault(x => string.Equals(x.TypeIdentifier, typeIdentifier, StringComparison.OrdinalIgnoreCase))
                   ?? new PlainCodeHighlighter();
        }
    }
}
