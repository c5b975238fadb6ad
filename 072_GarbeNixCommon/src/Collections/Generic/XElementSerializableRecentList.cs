/*
 * RecentList of serializable items, converting each with ToXElement and rebuilding it through new
 * T() then FromXElement.
 */
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Collections.Generic
{
	public class XElementSerializableRecentList<T> : RecentList<T> where T : IXElementSerializable, new()
	{
		public XElementSerializableRecentList()
			: base(
			(item) => item.ToXElement(),
			(element) =>
			{
				T item = new T();
				item.FromXElement(element);
				return item;
			})
		{ }
	}
}
