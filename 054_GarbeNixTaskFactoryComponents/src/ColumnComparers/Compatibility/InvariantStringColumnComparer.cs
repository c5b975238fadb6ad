namespace GarbeNix.TaskFactory.Components.ColumnComparers.Compatibility
{
    /// <summary>
    /// Compares strings using the culture-agnostic sorter
    /// </summary>
    public class InvariantStringColumnComparer : ColumnComparer
    {
        /// <summary>
        /// The same index is used for both rows, so the rows must share a column layout.
        /// </summary>
        public InvariantStringColumnComparer(int index)
            : base(index, index)
        {
        }

        #region ColumnComparer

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
            var v1 = (string)sourceValue;
            var v2 = (string)targetValue;
            // An ordinal comparison is culture-independent; a null on either side sorts before any
            // string rather than throwing.
            return string.CompareOrdinal(v1, v2);
        }
        #endregion
    }
}
