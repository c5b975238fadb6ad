/*
 * Orders enum values by ordinal, culture-independent comparison of the strings GetNoun returns for
 * them.
 */
using GarbeNix.Common.Helper;
using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Attributes
{
	public class EnumNounComparer : IComparer<Enum>
	{
		public int Compare(Enum x, Enum y)
		{
			return string.CompareOrdinal(x.GetNoun(), y.GetNoun());
		}
	}
}
