/*
 * Orders two boxed float values with float.CompareTo, which treats NaN as equal to NaN and less
 * than every other value, including negative infinity.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class SingleColumnComparer : NativeTypeColumnComparer
	{
		public SingleColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (float)sourceValue;
			var target = (float)targetValue;

			return source.CompareTo(target);
		}
	}
}
