namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System;

    /// <summary>
    /// Comparison object for double and numeric types
    /// </summary>
    public class DoubleColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DoubleColumnComparer"/> class.
        /// </summary>
        /// <param name="sourceFieldIndex">The source field index.</param>
        /// <param name="targetFieldIndex">The target field index.</param>
        /// <param name="typeName">Name of the type.</param>
        public DoubleColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
        }

        #region ColumnComparer Implementations
        /// <summary>
        /// Value comparison function. Compares the values and returns the difference type. 
        /// Assumes they are the same type and not null. This is up to the calling object to 
        /// verify.callers responsibility to make sure the values parameters are valid
        /// returns 1 if the source value is greater than target value, 
        /// 0 if the values are equal and -1 if the target value is 
        /// greater than the source value 
        /// </summary>
        /// <param name="sourceValue">The left hand value of the comparison</param>
        /// <param name="targetValue">The right had value of the comparison</param>
        /// <returns>
        /// The comparison result
        /// </returns>
        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            // Uses Double.CompareTo, which orders NaN below every other value and equal to itself,
            // so NaN rows sort first.
            return ((double) sourceValue).CompareTo((double) targetValue);
        }
        #endregion
    }
}
