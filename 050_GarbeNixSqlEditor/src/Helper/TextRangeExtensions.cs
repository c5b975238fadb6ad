/*
 * Tests whether an offset lies in a text range with the end offset counted as inside, so range
 * 5..10 matches both 5 and 10.
 */
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class TextRangeExtensions
    {
        public static bool ContainsOrEndsWith(this TextRange range, int offset)
        {
            return offset >= range.StartOffset && offset <= range.EndOffset;
        }
    }
}
