using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// Collection helpers that the plug-in loader and the usage reports call.
    /// </summary>
    public static class CollectionExtensions
    {
        /// <summary>Adds the item unless the collection already holds an equal one.</summary>
        public static void AddIfNotExists<T>(this ICollection<T> collection, T item)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (!collection.Contains(item))
            {
                collection.Add(item);
            }
        }

        /// <summary>
        /// Replaces the items with one new item per child element of <paramref name="element"/>, the
        /// reverse of ToXElement(parentElementName). A missing element leaves the collection empty.
        /// </summary>
        public static void FromXElement<T>(this ICollection<T> collection, XElement element)
            where T : IXElementSerializable, new()
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            collection.Clear();
            if (element == null)
            {
                return;
            }

            foreach (var childElement in element.Elements())
            {
                var item = new T();
                item.FromXElement(childElement);
                collection.Add(item);
            }
        }
    }
}
