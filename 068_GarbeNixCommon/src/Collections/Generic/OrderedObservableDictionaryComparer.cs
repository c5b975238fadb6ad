using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Collections.Generic
{
	/// <summary>
	/// A very simple comparer that allows for the passing of an inline comparison function
	/// </summary>
	internal sealed class OrderedObservableDictionaryComparer<T> :
		Comparer<T>
	{
		/// <summary>
		/// Ordering is delegated entirely to this function; it must be consistent and return zero
		/// for equal items.
		/// </summary>
		private readonly Comparison<T> _compareFunction;

		public OrderedObservableDictionaryComparer(Comparison<T> comparison)
		{
			// Rejecting null here keeps Compare from failing later on every call.
			if (comparison == null) { throw new ArgumentNullException("comparison"); }
			_compareFunction = comparison;
		}

		public override int Compare(T arg1, T arg2)
		{
			return _compareFunction.Invoke(arg1, arg2);
		}
	}
}
