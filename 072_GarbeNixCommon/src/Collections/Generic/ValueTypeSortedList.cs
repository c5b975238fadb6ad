/*
 * Sorted list of structs that finds items by binary search.
 */
using System.Collections.Generic;

namespace GarbeNix.Common.Collections.Generic
{
	public class ValueTypeSortedList<T> : SortedList<T> where T : struct
	{
		public ValueTypeSortedList() : base()
		{
		}

		public ValueTypeSortedList(IComparer<T> comparer) : base(comparer)
		{
		}

		protected override int IndexOfInternal(T item)
		{
			int index = OrderedList.BinarySearch(item, Comparer);

			// Any negative search result collapses to -1, meaning not found.
			if (index >= 0) return index;

			return -1;
		}
	}
}
