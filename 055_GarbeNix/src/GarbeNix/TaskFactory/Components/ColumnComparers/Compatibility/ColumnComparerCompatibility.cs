using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers.Compatibility
{
	//This extension to ColumnComparer provides legacy support in case we have typeNames that are not supported
	//by current code BUT there is some backward compatibility needed.

	public class InvariantStringColumnComparer : ColumnComparer
	{
		public InvariantStringColumnComparer(int index)
			: base(index, index)
		{
		}

		/// <summary>
		/// Plain ordinal comparison with no special handling of spaces, so its order can differ
		/// from StringColumnComparer's. String.CompareOrdinal sorts null before any string.
		/// </summary>
		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (string)sourceValue;
			var target = (string)targetValue;
			return String.CompareOrdinal(source, target);
		}
	}

	public class LongCompatibilityColumnComparer : NativeTypeColumnComparer
	{
		public LongCompatibilityColumnComparer(
			int sourceFieldIndex, int targetFieldIndex, string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		/// <summary>
		/// Unlike LongColumnComparer, this requires boxed longs on both sides; any other boxed
		/// numeric type throws on unboxing.
		/// </summary>
		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (long)sourceValue;
			var target = (long)targetValue;

			return source.CompareTo(target);
		}
	}
}
