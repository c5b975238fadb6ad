/*
 * Orders two decimal column values numerically; decimal comparison ignores scale, so 1.0 and 1.00
 * compare as equal and return 0.
 */
using System;
using System.Data.SqlTypes;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class DecimalColumnComparer : NativeTypeColumnComparer
    {
        public DecimalColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((decimal)sourceValue).CompareTo((decimal)targetValue);
        }
    }
}
