/*
 * Shortens text for one-line display: it keeps at most the first line, cuts it at a character
 * limit, and adds "..." whenever anything was dropped.
 */
namespace GarbeNix.SqlEditor.Helper
{
    internal static class StringExtensions
    {
        public static string LimitToSingleLineOrCharacterLimit(this string source, int limit)
        {
            // Only '\n' is searched. With limit 10, "abc\r\ndef" gives "abc\r..." and
            // "abcdefgh\nx" with limit 5 gives "abcde..."; text that starts with '\n' gives an
            // empty string with no ellipsis.
            var lineBreak = source.IndexOf('\n');
            if (lineBreak == 0)
                return string.Empty;

            if (lineBreak >= 0)
            {
                // Start with first line if there's a line break
                if (lineBreak >= limit)
                    return source.Substring(0, limit) + "...";

                return source.Substring(0, lineBreak) + "...";
            }

            if (source.Length > limit)
                return source.Substring(0, limit) + "...";

            return source;
        }
    }
}
