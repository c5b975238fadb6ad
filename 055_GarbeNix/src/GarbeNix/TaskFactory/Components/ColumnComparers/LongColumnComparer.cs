/*
 * Orders two values as 64-bit integers through Convert.ToInt64, so any convertible input works:
 * boxed ints, numeric strings, and null, which reads as 0. A ulong above long.MaxValue throws
 * OverflowException, and fractional values are rounded first.
 */
using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class LongColumnComparer : NativeTypeColumnComparer
    {
        public LongColumnComparer(
            int sourceFieldIndex, 
            int targetFieldIndex, 
            string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
        }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            var source = Convert.ToInt64(sourceValue);
            var target = Convert.ToInt64(targetValue);

            return source.CompareTo(target);
        }
    }
}
