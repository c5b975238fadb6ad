/*
 * Field-only attribute holding an integer ordering key, stored both as the base Number and as Key.
 */
using System;

namespace GarbeNix.Common.Attributes
{
	[AttributeUsage(AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
	public sealed class OrderingKeyAttribute : NumericAttribute
	{
		public OrderingKeyAttribute(int key) : base(key)
		{
			Key = key;
		}

		public int Key { get; private set; }
	}
}
