using System;
using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces.Extenders
{
    /// <summary>
    /// Extension methods that collect the full-text index entries of the data storage objects an
    /// object references.
    /// </summary>
    public static class DefinableObjectExtender
    {
        /// <summary>
        /// Returns enumerable of all the fulltext indices
        /// the <see cref="IDefinableObject"/> refers to.
        /// </summary>
        /// <param name="definableObject">Object to obtain referenced fulltext indices from.</param>
        /// <returns><see cref="IEnumerable&lt;SysEntry&gt;"/> with the fulltext indices
        /// the object refers to, or empty <see cref="IEnumerable&lt;SysEntry&gt;"/> if no index is referenced.</returns>
        public static IEnumerable<SysEntry> ReferencedFullTextIndexEntries(this IDefinableObject definableObject)
        {            
            if (definableObject == null) { throw new ArgumentNullException("definableObject"); }            

            if (!definableObject.ContainsFullTextIndexReference)
            {
                // Returns an empty list instead of null, so callers can enumerate the result
                // without a check.
                return new List<SysEntry>(0);
            }

            var referencedFullTextIndexableObjectIDs = new Dictionary<int, Object>();
            var fullTextIndexIDReferces = new List<SysEntry>();
            
            // The filter runs lazily during the loop below, so an object ID added in one iteration
            // already excludes later objects with the same ID.
            var owningFullTextIndexableObjects =
                definableObject.ReferencedObjects.OfType<IDataStorageObject>().Where(
                se => !referencedFullTextIndexableObjectIDs.ContainsKey(se.ObjectMajorId));

            foreach (var fullTextIndexableObject in owningFullTextIndexableObjects)
            {
                // Records the ID even when the object has no full-text index, so that ID is
                // skipped from then on.
                referencedFullTextIndexableObjectIDs.Add(fullTextIndexableObject.ObjectMajorId, null);
                if (fullTextIndexableObject.FullTextIndex != null)
                {                
                    fullTextIndexIDReferces.Add(fullTextIndexableObject.FullTextIndex);
                }
            }            
            return fullTextIndexIDReferces;
        }
    }
}
