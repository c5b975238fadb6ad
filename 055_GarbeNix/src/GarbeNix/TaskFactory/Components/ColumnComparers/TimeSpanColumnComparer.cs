using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class TimeSpanColumnComparer : NativeTypeColumnComparer
	{
		public TimeSpanColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		/// <summary>
		/// Compares by tick count; negative spans sort before zero.
		/// </summary>
		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (TimeSpan)sourceValue;
			var target = (TimeSpan)targetValue;

			return source.CompareTo(target);
		}
	}
}
