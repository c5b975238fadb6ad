/*
 * Orders binary column values by length first, so a shorter array is always smaller, then by the
 * first differing byte.
 */
using System.Data;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    public class ByteArrayColumnComparer : NativeTypeColumnComparer
    {
        public ByteArrayColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            byte[] sourceArray = (byte[])sourceValue;
            byte[] targetArray = (byte[])targetValue;

            if (sourceArray.Length != targetArray.Length)
                return sourceArray.Length - targetArray.Length;

            // Example: {1,5} against {1,3} gives differences 0 and 2, so 2 is returned; equal
            // arrays have no nonzero difference and FirstOrDefault yields 0.
            return sourceArray.Select((b, i) => b - targetArray[i]).FirstOrDefault(i => i != 0);
        }
    }
}
