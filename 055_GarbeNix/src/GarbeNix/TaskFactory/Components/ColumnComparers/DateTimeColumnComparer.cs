/*
 * Orders two DateTime column values chronologically; DateTime.CompareTo compares ticks only, so
 * values with different Kind but equal ticks compare as equal.
 */
using System;
using System.Data.SqlTypes;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class DateTimeColumnComparer : NativeTypeColumnComparer
    {
        public DateTimeColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            return ((DateTime)sourceValue).CompareTo((DateTime)targetValue);
        }
    }
}
