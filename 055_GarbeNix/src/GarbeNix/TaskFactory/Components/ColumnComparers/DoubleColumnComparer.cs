/*
 * Orders two double column values using double.CompareTo, which treats NaN as equal to NaN and
 * smaller than every other value, including negative infinity.
 */
using System;
using System.Data.SqlTypes;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class DoubleColumnComparer : NativeTypeColumnComparer
    {
        public DoubleColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) {}

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((double)sourceValue).CompareTo((double)targetValue);
        }
    }
}
