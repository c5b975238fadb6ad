/*
 * Collects the distinct schema entries that a programmable object's parameters reference. It skips
 * the object itself and any entry not marked comparable, and removes duplicates by their Key.
 */
using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces.Extenders
{
    public static class ProgrammableObjectExtender
    {
        /// <summary>
        /// Returns enumerable of referenced <see cref="SysEntry"/>'s from the
        /// <see cref="IProgrammableObject.Parameters"/>.
        /// </summary>
        public static IEnumerable<SysEntry> ReferencedObjects(this IProgrammableObject programmableObject)
        {
            // Keyed by SysEntry.Key, so an entry referenced by several parameters is kept once,
            // with the first occurrence kept.
            var references = new Dictionary<string, SysEntry>();

            foreach (var parameter in programmableObject.Parameters)
            {
                foreach (var reference in parameter.ReferencedObjects)
                {                    
                    // An entry whose ObjectMajorId equals the object's own is treated as the
                    // object itself and dropped.
                    if (reference.ObjectMajorId != programmableObject.ObjectMajorId && reference.IsComparable)
                    {
                        var referenceKey = reference.Key;
                        if (!references.ContainsKey(referenceKey))
                        {
                            references.Add(referenceKey, reference);
                        }
                    }
                }
            }
            return references.Values;
        }
    }
}
