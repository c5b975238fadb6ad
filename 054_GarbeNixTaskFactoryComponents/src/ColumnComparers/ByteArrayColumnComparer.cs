using System.Linq;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// COMPARE BYTE ARRAY
    /// </summary>
    public class ByteArrayColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// Compares two byte arrays: first by length, then by the first differing byte.
        /// </summary>
        public ByteArrayColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
        }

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
            byte[] sourceBytes = (byte[])sourceValue;
            byte[] targetBytes = (byte[])targetValue;
            if (sourceBytes.Length != targetBytes.Length)
            {
                // A shorter array sorts first, whatever its contents: a length-2 array against a
                // length-5 array gives -3.
                return sourceBytes.Length - targetBytes.Length;
            }

            // Gives the first non-zero byte difference, such as 10 - 250 = -240, or 0 when all
            // bytes match.
            return sourceBytes
                .Select((t, i) => t - targetBytes[i])
                .FirstOrDefault(diff => diff != 0);
        }
    }
}
