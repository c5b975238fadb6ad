using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// Finds the type under which values of two column types can be compared with each other:
    /// the type itself when both are the same, the wider of two numeric types, string for
    /// characters and strings. Types that cannot be compared give null.
    /// </summary>
    public static class TypeCompatibilityMap
    {
        /// <summary>
        /// Numeric types from the narrowest to the widest.
        /// </summary>
        private static readonly IList<Type> NumericOrder = new[]
        {
            typeof(byte), typeof(short), typeof(int), typeof(long), typeof(float), typeof(double), typeof(decimal)
        };

        public static Type GetComparisonType(Type left, Type right)
        {
            if (left == null || right == null)
            {
                return null;
            }

            if (left == right)
            {
                return left;
            }

            var leftRank = NumericOrder.IndexOf(left);
            var rightRank = NumericOrder.IndexOf(right);
            if (leftRank >= 0 && rightRank >= 0)
            {
                return NumericOrder[Math.Max(leftRank, rightRank)];
            }

            if ((left == typeof(string) || left == typeof(char)) && (right == typeof(string) || right == typeof(char)))
            {
                return typeof(string);
            }

            return null;
        }
    }
}
