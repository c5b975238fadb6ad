/*
 * Compares two boxed Guid values by one of three orderings chosen at construction: the framework's
 * Guid comparison, or byte-by-byte over one of two index tables. The chosen ordering is kept as a
 * delegate, so each call skips the switch.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class GuidColumnComparer : NativeTypeColumnComparer
	{
		public enum GuidSortAlgorithm
		{
			[Description("SQL Server Order By")]
			SqlGuid,
			[Description("Sort Transform")]
			SortTransform,
			[Description(".NET Guid")]
			DotNetGuid
		}

		private Func<Guid, Guid, int> comparer;

		public GuidColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName, GuidSortAlgorithm sortAlgorithm = GuidSortAlgorithm.SqlGuid)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
			switch (sortAlgorithm)
			{
				case GuidSortAlgorithm.DotNetGuid:
					comparer = (x, y) => x.CompareTo(y);
					break;
				case GuidSortAlgorithm.SortTransform:
					comparer = (x, y) => Compare(x, y, SortOrder);
					break;
				case GuidSortAlgorithm.SqlGuid:
					comparer = (x, y) => Compare(x, y, SqlOrder);
					break;
			}

		}

		/// <summary>
		/// Indexes into the 16-byte Guid.ToByteArray result, visited in this order; the two tables
		/// differ only in whether index 4 or 5 comes first.
		/// </summary>
		private static readonly int[] SqlOrder = new int[] { 10, 11, 12, 13, 14, 15, 08, 09, 06, 07, 04, 05, 00, 01, 02, 03 };
		private static readonly int[] SortOrder = new int[] { 10, 11, 12, 13, 14, 15, 08, 09, 06, 07, 05, 04, 00, 01, 02, 03 };

		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (Guid)sourceValue;
			var target = (Guid)targetValue;

			return comparer(source, target);
		}
		/// <summary>
		/// The first differing byte, compared as unsigned, decides; if all sixteen match the result
		/// is 0.
		/// </summary>
		int Compare(Guid left, Guid right, int[] order)
		{
			byte[] leftBytes = left.ToByteArray();
			byte[] rightBytes = right.ToByteArray();

			for (int i = 0; i < order.Length; ++i)
			{
				int j = order[i];
				int result = leftBytes[j].CompareTo(rightBytes[j]);
				if (result != 0) return result;
			}
			return 0;
		}
	}
}
