using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;

namespace App.Validation
{
    /// <summary>
    /// Extensions to simplify validation result mangling.
    /// </summary>
    internal static class ValidationMessageFormatter
    {
        /// <summary>
        /// Gets the validation error messages with the specified <paramref name="header" />.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <param name="header">The header.</param>
        /// <returns>The error message block for <paramref name="result" />.  Will equal header if no errors exist.</returns>
        public static string ToMessageText(this IValidationResult result, string header)
        {
            var bldr = new StringBuilder();
            // The header is followed by a blank line, then one line per error, so with no errors
            // the text is the header plus two line breaks.
            bldr.AppendLine(header).AppendLine();
            result.ValidationErrorMessages.Each(x => bldr.AppendLine(x));
            return bldr.ToString();
        }
    }
}
