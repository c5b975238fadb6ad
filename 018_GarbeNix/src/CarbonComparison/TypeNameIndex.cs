/*
 * Gives process-wide static access to one lazily created TypeNameRegistry. Every caller therefore
 * gets the same integer key for the same type name, and a key from GetByName can be turned back
 * into its name with GetName.
 */
namespace CarbonComparison
{
    /// <summary>
    ///   Shared access to a single registry of object type names and their keys.
    /// </summary>
    internal static class TypeNameIndex
    {
        private static TypeNameRegistry s_registry;
        private static readonly object s_lockObject = new object();

        private static TypeNameRegistry Registry
        {
            get
            {
                // The lock makes sure that racing first accesses create only one registry.
                lock (s_lockObject)
                {
                    if (s_registry == null)
                    {
                        s_registry = new TypeNameRegistry();
                    }
                }
                return s_registry;
            }
        }

        public static string GetName(int id)
        {
            return Registry.GetName(id);
        }

        public static int GetByName(string typeName)
        {
            return Registry.GetKey(typeName);
        }
    }
}
