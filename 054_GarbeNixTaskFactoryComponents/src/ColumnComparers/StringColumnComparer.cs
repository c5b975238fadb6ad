namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// String comparison object
    /// </summary>
    [Localizable(false)]
    public class StringColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StringColumnComparer"/> class.
        /// </summary>
        /// <param name="sourceFieldIndex">The source field index.</param>
        /// <param name="targetFieldIndex">The target field index.</param>
        /// <param name="typeName">Name of the type.</param>
        public StringColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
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
            // Compares character by character by code unit, but a space always sorts below any
            // other character.
            var strA = (string)sourceValue;
            var strB = (string)targetValue;
            var lengthA = strA.Length;
            var lengthB = strB.Length;
            var commonLength = Math.Min(strA.Length, strB.Length);
            for (var index = 0; index < commonLength; index++)
            {
                var charA = strA[index];
                var charB = strB[index];
                if (charA != charB)
                {
                    // Gives "a b" < "a!b" even though '!' is below ' ' in ordinal order.
                    if (charA == ' ')
                    {
                        return -1;
                    }

                    if (charB == ' ')
                    {
                        return 1;
                    }

                    // The characters already differ here, so this is never zero; the check only
                    // guards the return.
                    var temp = charA.CompareTo(charB);
                    if (temp != 0)
                    {
                        return temp;
                    }
                }
            }

            if (lengthA != lengthB)
            {
                // When one string is a prefix of the other, the shorter one sorts first and the
                // result is the length difference, for example "ab" against "abcd" gives -2.
                return lengthA - lengthB;
            }

            return 0;
        }

        #endregion
    }
}
