/*
 * Orders two strings character by character: at the first difference a space sorts below any other
 * character, otherwise ordinal code values decide; a null input throws.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	[Localizable(false)]
	public class StringColumnComparer : NativeTypeColumnComparer
	{
		public StringColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var left = (string)sourceValue;
			var right = (string)targetValue;
			int i;
			int l = left.Length;
			int r = right.Length;
			var m = Math.Min(left.Length, right.Length);

			for (i = 0; i < m; i++)
			{
				var lc = left[i]; var rc = right[i];
				if (lc != rc)
				{
					if (lc == ' ') return -1;
					if (rc == ' ') return 1;
					var compare = lc.CompareTo(rc);
					if (compare != 0) return compare;
				}
			}

			// With equal prefixes the shorter string sorts first, and the raw length difference is
			// returned, e.g. "abc" against "a" gives 2.
			if (l != r) return l - r;

			return 0;
		}
	}
}
