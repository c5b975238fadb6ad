using System.Text;
using System.Text.RegularExpressions;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    ///     StringExtensions
    ///     Provides extensions to the string value type.
    /// </summary>
    public static class StringExtensions
    {
        #region Methods

        /// <summary>
        /// A character counts as an initial when it starts the string, is an upper-case letter
        /// right after a lower-case one, or follows '.', space, '_', '#' or '@'. For "orderLine_id"
        /// that gives "oLi".
        /// </summary>
        private static readonly Regex AcronymRegex =
            new Regex(@"(^[a-zA-Z0-9_]|(?<=[a-z])[A-Z]|(?<=[\. _#@])[a-zA-Z0-9])");

        /// <summary>
        ///     Gets the "camel humps" of the string, seperating words at individual capital letters.
        /// </summary>
        /// <param name="value">The extension subject.</param>
        /// <returns>The word split by the capitalizations.</returns>
        public static string GetCamelHumps(this string value)
        {
            // Null, empty or whitespace-only input gives an empty string, never null.
            if (string.IsNullOrWhiteSpace(value))
            {
                return string.Empty;
            }

            var sb = new StringBuilder();
            try
            {
                var match = AcronymRegex.Match(value);
                while (match.Success)
                {
                    sb.Append(match.Value);
                    match = match.NextMatch();
                }
            }
            catch (RegexMatchTimeoutException)
            {
            }

            return sb.ToString();
        }

        #endregion
    }
}
