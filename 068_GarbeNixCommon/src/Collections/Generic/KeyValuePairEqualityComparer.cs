using System.Collections.Generic;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// Generic equality comparer for KeyValuePairs.
    /// </summary>
    /// <typeparam name="TKey">Key type of the KeyValuePair.</typeparam>
    /// <typeparam name="TValue">Value type of the KeyValuePair.</typeparam>
    public sealed class KeyValuePairEqualityComparer<TKey, TValue> : IEqualityComparer<KeyValuePair<TKey, TValue>>
    {
        /// <summary>
        /// Determines whether the specified key value pairs are equal.
        /// </summary>
        /// <param name="x">First KeyValuePair to compare.</param>
        /// <param name="y">Second KeyValuePair to compare.</param>
        /// <returns>True if the KeyValuePairs are equal; otherwise false.</returns>
        public bool Equals(KeyValuePair<TKey, TValue> x, KeyValuePair<TKey, TValue> y)
        {
            // Only keys are compared; values are ignored, so pairs with the same key and different
            // values are equal.
            if (x.Key == null && y.Key == null)
            {
                return true;
            }
            if (x.Key == null || y.Key == null)
            {
                return false;
            }
            // Uses the key's own Equals, whereas GetHashCode uses the default comparer; a key type
            // whose two notions differ breaks hashing.
            return x.Key.Equals(y.Key);
        }

        /// <summary>
        /// Gets the hash code of a keyValuePair.
        /// </summary>
        /// <param name="obj">The KeyValuePair to check.</param>
        /// <returns>The hashcode.</returns>
        public int GetHashCode(KeyValuePair<TKey, TValue> obj)
        {
            // Hashes the key only, consistent with Equals ignoring the value.
            var comparer = System.Collections.Generic.EqualityComparer<TKey>.Default;
            return comparer.GetHashCode(obj.Key);
        }
    }
}
