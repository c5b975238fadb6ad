/*
 * Recolors fixed HTML color codes in IntelliPrompt snippets to theme colors. The factory formats
 * three WPF colors once as #RRGGBB strings and builds one replace transform that every provider it
 * creates shares. Each provider applies that transform to its snippet whenever content is
 * requested, then hands the result to SqlImageHtmlContentProvider.
 */
using System;
using System.Globalization;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

namespace GarbeNix.SqlEditor.Helper
{
    internal class ThemedSqlImageHtmlContentProvider : IContentProvider
    {
        private readonly string _htmlSnippet;
        private readonly Func<string, string> _transform;

        public ThemedSqlImageHtmlContentProvider(string htmlSnippet, Func<string, string> transform)
        {
            _htmlSnippet = htmlSnippet;
            _transform = transform;
        }

        public object GetContent()
        {
            // The transform runs again on every GetContent call; its result is not cached.
            return new SqlImageHtmlContentProvider(_transform(_htmlSnippet)).GetContent();
        }
    }

    public class ThemedSqlImageHtmlContentProviderFactory
    {
        private readonly string _invalidColor;
        private readonly string _headingColor;
        private readonly string _descriptionColor;
        private readonly Func<string, string> _transform;

        public ThemedSqlImageHtmlContentProviderFactory(Color invalidColor,
            Color headingColor, Color descriptionColor)
        {
            _invalidColor = FormatColor(invalidColor);
            _headingColor = FormatColor(headingColor);
            _descriptionColor = FormatColor(descriptionColor);

            // Matches are exact and case-sensitive, so "#0000aa" in a snippet stays unchanged. The
            // replacements run in order, so if the invalid color formats as "#0000AA" it is then
            // replaced again with the description color.
            _transform = x => (x)
                .Replace("#800000", _invalidColor)
                .Replace("#0000AA", _descriptionColor)
                .Replace("#006600", _headingColor);
        }

        private static string FormatColor(Color color)
        {
            // The alpha channel is dropped; e.g. R=255, G=128, B=0 gives "#FF8000".
            return string.Format(CultureInfo.InvariantCulture, "#{0:X2}{1:X2}{2:X2}", color.R, color.G, color.B);
        }

        public IContentProvider CreateContentProvider(string htmlSnippet)
        {
            return new ThemedSqlImageHtmlContentProvider(htmlSnippet, _transform);
        }
    }
}
