namespace GarbeNix.TaskFactory.Components.ColumnComparers.Compatibility
{
    /// <summary>
    /// Comparer for all types which are safely castable to a long value
    /// </summary>
    public class LongCompatibilityColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Unboxes to long directly, so both values must already be boxed Int64; boxed Int32 throws
        /// despite the class summary.
        /// </summary>
        public LongCompatibilityColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName) : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
        }
        #region ColumnComparer Implementation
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
            return ((long)sourceValue).CompareTo((long)(targetValue));
        }
        #endregion
    }
}
