using System;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor
{
    /// <summary>
    /// Adds a sequence to any collection, as List&lt;T&gt;.AddRange does for lists; the token stores
    /// keep their items behind IList&lt;T&gt;.
    /// </summary>
    internal static class CollectionExtensions
    {
        public static void AddRange<T>(this ICollection<T> collection, IEnumerable<T> items)
        {
            if (collection == null)
                throw new ArgumentNullException("collection");
            if (items == null)
                throw new ArgumentNullException("items");

            foreach (T item in items)
                collection.Add(item);
        }
    }
}
