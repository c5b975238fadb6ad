using System.Collections.Generic;
using System.Collections.Specialized;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// A list of the suite's elements that reports its changes (NotifiableList, OwnerList in the core).
	/// </summary>
	/// <typeparam name="T">The type of item contained in the list.</typeparam>
	public interface INotifiableList<T> : IList<T>, INotifyCollectionChanged
	{
	}
}
