namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// Comparison object for the int type
    /// </summary>
    public class IntColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IntColumnComparer"/> class.
        /// </summary>
        /// <param name="sourceFieldIndex">The source field index.</param>
        /// <param name="targetFieldIndex">The target field index.</param>
        /// <param name="typeName">Name of the type.</param>
        public IntColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
        }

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
            // Needs a boxed Int32; boxed Int16 or Int64 values throw InvalidCastException on
            // unboxing.
            return ((int) sourceValue).CompareTo((int) targetValue);
        }
    }
}
