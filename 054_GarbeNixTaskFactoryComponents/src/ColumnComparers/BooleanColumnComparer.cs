using System;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// COMPARE BOOLEAN
    /// </summary>
    public class BooleanColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Initializes a new instance of the BooleanColumnComparer class.
        /// </summary>
        /// <param name="sourceFieldIndex">The index of the source field.</param>
        /// <param name="targetFieldIndex">The index of the target field.</param>
        /// <param name="typeName"> The name of this data type.</param>
        public BooleanColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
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
            // Both values must be bool or the cast throws; false sorts before true.
            return ((bool)sourceValue).CompareTo((bool)targetValue);
        }
    }
}
