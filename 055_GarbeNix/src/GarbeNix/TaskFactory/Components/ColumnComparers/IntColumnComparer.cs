/*
 * Orders two boxed int values; unboxing needs an exact int, so a boxed short or long throws
 * InvalidCastException, and null throws NullReferenceException.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class IntColumnComparer : NativeTypeColumnComparer
	{
		public IntColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (int)sourceValue;
			var target = (int)targetValue;

			return source.CompareTo(target);
		}
	}
}
