/*
 * Orders two boxed short values; the cast is an unboxing, so anything not boxed exactly as short,
 * such as an int, throws InvalidCastException.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class ShortColumnComparer : NativeTypeColumnComparer
	{
		public ShortColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex, typeName)
		{
		}

		protected override int CompareInternal(object sourceValue, object targetValue)
		{
			var source = (short)sourceValue;
			var target = (short)targetValue;

			return source.CompareTo(target);
		}
	}
}
