/*
 * Reverse lookups that return the key whose dictionary value equals the given value.
 */
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public static class ExtensionMethods
    {
        public static string GetKeyForValue(this Dictionary<string, int> values, int value)
        {
            // With no matching entry the default pair yields a null key, and two or more matches
            // make SingleOrDefault throw InvalidOperationException.
            return values.SingleOrDefault(c => c.Value == value).Key;
        }

        public static int GetKeyForValue(this Dictionary<int, string> values, string value)
        {
            // Returns 0 when no entry matches, and throws when several share the value.
            return values.SingleOrDefault(c => c.Value == value).Key;
        }
    }
}
