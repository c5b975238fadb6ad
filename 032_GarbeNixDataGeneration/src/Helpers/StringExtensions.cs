using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.DataGeneration.Helpers
{
    public static class StringExtensions
    {
        /// <summary>
        /// Returns a stable hash code based on character values.
        /// This hashcode will not change between calls and between CLR upgrades.
        /// </summary>
        /// <returns>A stable hash code generated based on character values.</returns>
        public static int GetStableHashCode(this string source)
        {
            if (source == null)
            {
                // A null string hashes to 0, the same value as an empty string.
                return 0;
            }

            unchecked
            {
                // Each step computes current * 33 plus current shifted right by 27, XORed with the
                // character code. For "a": (0 + 0 + 0) ^ 97 = 97. Unchecked arithmetic lets the
                // value wrap around instead of throwing.
                return source.Aggregate(0, (current, c) => ((current << 5) + current + (current >> 27)) ^ c);
            }
        }

        /// <summary>
        /// Gets a truncated value using the key and maxLengthDictionary if the value is too big.
        /// </summary>
        /// <param name="value">The value to try to truncate.</param>
        /// <param name="key">The key used to find a value in <paramref name="maxLengthDictionary"/>.</param>
        /// <param name="maxLengthDictionary">The max length dictionary.</param>
        /// <returns>
        /// The original value if the value is null or if the key is not found within the dictionary.
        /// Otherwise, the original value or a truncated subportion of the original value.</returns>
        public static string GetTruncatedValueIfKeyPresentInDictionary(this string value, string key, IDictionary<string, int> maxLengthDictionary)
        {
            if (value == null)
            {
                return null;
            }

            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            if (maxLengthDictionary == null)
            {
                throw new ArgumentNullException("maxLengthDictionary");
            }

            int maxLength;
            if (!maxLengthDictionary.TryGetValue(key, out maxLength))
            {
                return value;
            }

            // A maximum of zero or less means no limit, so the value is returned as it is.
            if (maxLength <= 0)
            {
                return value;
            }

            return value.Length > maxLength
                       ? value.Substring(0, maxLength)
                       : value;
        }
    }
}
