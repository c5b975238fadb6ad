using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Position of the first item that matches a predicate (WizardEditor finds the active page).
	/// </summary>
	internal static class ListExtensions
	{
		public static int IndexOf<T>(this IEnumerable<T> items, Func<T, bool> predicate)
		{
			var index = 0;
			foreach (var item in items)
			{
				if (predicate(item))
				{
					return index;
				}

				index++;
			}

			return -1;
		}
	}
}
