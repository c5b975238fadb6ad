using System;
using System.Collections;
using System.Collections.Generic;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// ReferenceTypeSortedList implements a sorted collection that is focused on reference types (compares references vs value).
    /// </summary>
    /// <typeparam name="T">The reference type.</typeparam>
    public class ReferenceTypeSortedList<T> : SortedList<T>
        where T : class
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ReferenceTypeSortedList{T}"/> class.
        /// </summary>
        public ReferenceTypeSortedList()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferenceTypeSortedList{T}"/> class.
        /// </summary>
        /// <param name="comparer">The comparer.</param>
        public ReferenceTypeSortedList(IComparer<T> comparer)
            : base(comparer)
        {
        }

        /// <summary>
        /// Binary search lands on some item that compares equal, not necessarily the first, so both
        /// neighbours are scanned until the comparer reports a difference.
        /// </summary>
        protected override int IndexOfInternal(T item)
        {
            var comparer = Comparer;
            var index = OrderedList.BinarySearch(item, comparer);
            if (index < 0)
            {
                // When no equal item exists, scanning from 0 stops at the first unequal item and
                // the method returns -1.
                index = 0;
            }

            for (var i = index; i < OrderedList.Count; i++)
            {
                if (comparer.Compare(OrderedList[i], item) != 0)
                {
                    break;
                }
                if (ReferenceEquals(OrderedList[i], item))
                {
                    return i;
                }
            }

            // Starts at index again so that it works on an empty list, where the minimum is -1 and
            // the loop does not run.
            for (var i = Math.Min(index, OrderedList.Count - 1); i >= 0; i--)
            {
                if (comparer.Compare(OrderedList[i], item) != 0)
                {
                    break;
                }
                
                if (ReferenceEquals(OrderedList[i], item))
                {
                    return i;
                }
            }

            return -1;
        }
    }
}
