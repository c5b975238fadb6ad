/*
 * Orders two byte column values by numeric value after casting each to byte; the sign of the
 * result, not its size, carries the ordering.
 */
using System;
using System.Data.SqlTypes;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class ByteColumnComparer : NativeTypeColumnComparer
    {
        public ByteColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((byte)sourceValue).CompareTo((byte)targetValue);
        }
    }
}
