/*
 * Orders two char column values by their UTF-16 code unit numbers, so 'B' (66) sorts before 'a'
 * (97) regardless of culture.
 */
using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class CharColumnComparer : NativeTypeColumnComparer
    {
        public CharColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((char)sourceValue).CompareTo((char)targetValue);
        }
    }
}
