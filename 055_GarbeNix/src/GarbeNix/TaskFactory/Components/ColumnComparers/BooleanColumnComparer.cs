/*
 * Orders two boolean column values by casting each to bool, so false sorts before true; any value
 * of another type throws on the cast.
 */
using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class BooleanColumnComparer : NativeTypeColumnComparer
    {
        public BooleanColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((bool)sourceValue).CompareTo((bool)targetValue);
        }
    }
}
