/*
 * Gives each distinct type name a sequential integer key starting at 0 and maps keys back to
 * names, with both lookups serialized by one lock.
 */
using System.Collections.Generic;

namespace CarbonComparison
{
    /// <summary>
    ///   A class to store counted object type names with counted IDs
    /// </summary>
    internal class TypeNameRegistry
    {
        private readonly List<string> m_namesToKeys = new List<string>();
        private readonly object m_operationLockObject = new object();
        private readonly Dictionary<string, int> _namesToKeys = new Dictionary<string, int>();

        public TypeNameRegistry()
        {
        }

        public int GetKey(string typeName)
        {
            lock (m_operationLockObject)
            {
                int key;
                if (_namesToKeys.TryGetValue(typeName, out key))
                {
                    return key;
                }
                // The new key is the list count before the add, so a name's list index is its key;
                // for example, the third distinct name gets key 2.
                key = m_namesToKeys.Count;
                m_namesToKeys.Add(typeName);
                _namesToKeys.Add(typeName, key);
                return key;
            }
        }

        public string GetName(int id)
        {
            lock (m_operationLockObject)
            {
                // An id that GetKey never returned makes the list indexer throw
                // ArgumentOutOfRangeException.
                return m_namesToKeys[id];
            }
        }
    }
}
