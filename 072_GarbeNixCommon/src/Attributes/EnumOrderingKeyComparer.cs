/*
 * Orders enum values by calling CompareTo on the keys GetOrderingKey returns for each.
 */
using GarbeNix.Common.Helper;
using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Attributes
{
	public class EnumOrderingKeyComparer : IComparer<Enum>
	{
		public int Compare(Enum x, Enum y)
		{
			return x.GetOrderingKey().CompareTo(y.GetOrderingKey());
		}
	}
}
