/*
 * Collects the distinct schema entries that a tabular object's columns reference. It leaves out
 * the object itself, non-comparable entries and SysTableChildObject entries, and collapses
 * duplicates by Key.
 */
using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces.Extenders
{
    public static class TabularObjectExtender
    {

        /// <summary>
        /// Returns enumerable of referenced <see cref="SysEntry"/>'s from the
        /// <see cref="ITabularObject.Columns"/>.
        /// </summary>
        public static IEnumerable<SysEntry> ReferencedObjects(this ITabularObject tabularObject)
        {
            // Keyed by SysEntry.Key: when two columns reference the same entry, only the first
            // instance seen is kept.
            var references = new Dictionary<string, SysEntry>();
                        
            foreach (var column in tabularObject.Columns)
            {
                foreach (var reference in column.ReferencedObjects)
                {                    
                    //Filter ourselves, non-comparable entries and table child objects out.
                    if (reference.ObjectMajorId != tabularObject.ObjectMajorId && reference.IsComparable && !(reference is SysTableChildObject))
                    {
                        var referenceKey = reference.Key;
                        if (!references.ContainsKey(referenceKey))
                        {
                            references.Add(referenceKey, reference);
                        }
                    }
                }
            }

            // Callers receive the dictionary's value collection, and Dictionary documents no
            // enumeration order, so don't rely on column order.
            return references.Values;
        }                
    }
}
