/*
 * Reverse lookups on dictionaries: each method scans the entries with LINQ and returns the key
 * whose value matches.
 */
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public static class ExtensionMethods
    {
        public static string GetKeyForValue(this Dictionary<string, int> values, int value)
        {
            // A missing value yields null, and a value held by two or more keys throws
            // InvalidOperationException.
            return values.SingleOrDefault(x => x.Value == value).Key;
        }

        public static int GetKeyForValue(this Dictionary<int, string> values, string value)
        {
            // A missing value yields 0, the same as a real key of 0.
            return values.SingleOrDefault(x => x.Value == value).Key;
        }
    }
}
