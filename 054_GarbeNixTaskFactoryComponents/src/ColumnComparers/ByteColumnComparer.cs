using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// COMPARE BYTE
    /// </summary>
    public class ByteColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Initializes a new instance of the ByteColumnComparer class.
        /// </summary>
        /// <param name="sourceFieldIndex">The index of the source field.</param>
        /// <param name="targetFieldIndex">The index of the target field.</param>
        /// <param name="typeName"> The name of this data type.</param>
        public ByteColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName) { }

        /// <summary>
        /// Internally performs a native comparison between the two typed values.
        /// </summary>
        /// <param name="sourceValue"></param>
        /// <param name="targetValue"></param>
        /// <returns>-1 if sourceValue is less than targetValue
        /// 0 if sourceValue is equal to targetValue
        /// 1 if sourceValue is greater than targetValue.</returns>
        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            // Both values must be boxed bytes; a boxed int of the same value fails the unboxing
            // cast.
            return ((byte)sourceValue).CompareTo((byte)targetValue);
        }
    }
}
