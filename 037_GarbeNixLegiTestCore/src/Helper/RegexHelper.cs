using System;
using System.Text.RegularExpressions;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class that contains Regex expression helpers.</summary>
    public static class RegexHelper
    {
        /// <summary>Checks to see if the given pattern if a valid expression</summary>
        /// <param name="pattern">The pattern to look for.</param>
        /// <returns>True if it is a valid regex expression; otherwise false</returns>
        public static bool IsValid(string pattern)
        {
            // A pattern is valid when the Regex constructor accepts it; a null pattern gives
            // ArgumentNullException, an ArgumentException, so it counts as invalid.
            Regex testRegex;
            try
            {
                testRegex = new Regex(pattern);
            }
            catch (ArgumentException)
            {
                testRegex = null;
            }

            return testRegex != null;
        }
    }
}
