using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// An ordered collection whose items are also looked up by a key that a selector takes from
    /// each item. Used by <see cref="OrderedObservableDictionary{TKey,TValue}"/> to hold its pairs.
    /// </summary>
    public class KeyedValueCollection<TKey, TItem> : KeyedCollection<TKey, TItem>
    {
        private readonly Func<TItem, TKey> keySelector;

        public KeyedValueCollection(Func<TItem, TKey> keySelector)
            : this(keySelector, null)
        {
        }

        public KeyedValueCollection(Func<TItem, TKey> keySelector, IEqualityComparer<TKey> comparer)
            : base(comparer)
        {
            if (keySelector == null)
            {
                throw new ArgumentNullException("keySelector");
            }

            this.keySelector = keySelector;
        }

        protected override TKey GetKeyForItem(TItem item)
        {
            return keySelector(item);
        }

        /// <summary>Sorts the items in place; the key lookup is unaffected by the order.</summary>
        public void Sort(Comparison<TItem> comparison)
        {
            ((List<TItem>)Items).Sort(comparison);
        }

        public void SortKeys()
        {
            SortKeys(Comparer<TKey>.Default);
        }

        public void SortKeys(IComparer<TKey> comparer)
        {
            SortKeys(comparer.Compare);
        }

        public void SortKeys(Comparison<TKey> comparison)
        {
            Sort((x, y) => comparison(keySelector(x), keySelector(y)));
        }
    }
}
