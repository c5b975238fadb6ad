/*
 * Reduces free-form text to an identifier-like name by keeping only the characters a selector
 * accepts, skipping digits until the first non-digit is kept, capping the length at 64 and
 * returning a fixed name for blank input.
 */
using System;
using System.Linq;
using System.Text;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class NameCleaner
    {
        public static bool IsCleanName(string name)
        {
            // "Step (1)" strips to "Step1" and also cleans to "Step1", so it is clean; "1 Step"
            // strips to "1Step" but cleans to "Step", so it is not.
            return !String.IsNullOrWhiteSpace(name) && String.Equals(GetCleanName(name),
                       name.Replace(" ", String.Empty).Replace("(", String.Empty).Replace(")", String.Empty),
                       StringComparison.Ordinal);
        }

        public static string GetCleanName(string name)
        {
            return GetCleanName(name, c => char.IsLetterOrDigit(c) || c == '_');
        }

        public static string GetCleanNameWithSpaces(string name)
        {
            return GetCleanName(name, c => char.IsLetterOrDigit(c) || c == '_' || c == ' ');
        }

        public static string GetCleanName(string name, Func<char, bool> selector)
        {
            if (String.IsNullOrWhiteSpace(name))
            {
                return "UnnamedItem";
            }

            var sb = new StringBuilder();
            // Stays true only until a character is appended, so later digits are kept ("a1b" stays
            // "a1b").
            var first = true;

            // filter out only valid characters
            foreach (var chr in name.Where(selector))
            {
                // can't start with a digit
                if (char.IsDigit(chr) && first)
                {
                    continue;
                }

                sb.Append(chr);
                first = false;
            }

            name = sb.ToString();

            // truncate names that are too long
            if (name.Length > 64)
            {
                // Any characters after the 64th are discarded.
                name = name.Substring(0, 64);
            }

            return name;
        }
    }
}
