namespace GarbeNix.Common.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    ///   Provides extension methods for the Dictionary object.
    /// </summary>
    public static class DictionaryExtensions
    {
        /// <summary>
        ///   Attempts to retrieve a value by key and cast it to the type specified.
        /// </summary>
        /// <typeparam name="TKey"> </typeparam>
        /// <typeparam name="TValue"> </typeparam>
        /// <typeparam name="TCast"> </typeparam>
        /// <param name="dictionary"> The hash. </param>
        /// <param name="key"> The key. </param>
        /// <param name="output"> The output. </param>
        /// <returns> </returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public static bool TryGetValueAs<TKey, TValue, TCast>(this Dictionary<TKey, TValue> dictionary, TKey key, out TCast output) where TCast : class
        {
            if (dictionary == null)
            {
                throw new ArgumentNullException("dictionary");
            }

            TValue value;
            if (dictionary.TryGetValue(key, out value))
            {
                // 'as' gives null both for a value of the wrong type and for a stored null, so
                // either case returns false with output null.
                var result = value as TCast;
                if (result != null)
                {
                    output = result;
                    return true;
                }
            }

            output = null;
            return false;
        }

        /// <summary>
        ///   Attempts to add the key and value specified if the key does not already exist.
        /// </summary>
        /// <typeparam name="TKey"> </typeparam>
        /// <typeparam name="TValue"> </typeparam>
        /// <param name="dictionary"> The dictionary. </param>
        /// <param name="key"> The key. </param>
        /// <param name="value"> The value. </param>
        public static void AddIfNotExists<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key, TValue value)
        {
            if (dictionary == null)
            {
                throw new ArgumentNullException("dictionary");
            }

            // The first value stored for a key wins. Later values for that key are dropped without
            // an error, unlike Add.
            if (!dictionary.ContainsKey(key))
            {
                dictionary.Add(key, value);
            }
        }

        /// <summary>
        ///   Returns a dictionary containing all the entries in the current dictionary except the keys specified.
        /// </summary>
        /// <typeparam name="TKey"> </typeparam>
        /// <typeparam name="TValue"> </typeparam>
        /// <param name="dictionary"> The dictionary. </param>
        /// <param name="keys"> The keys. </param>
        /// <returns> </returns>
        public static Dictionary<TKey, TValue> GetException<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, IEnumerable<TKey> keys)
        {
            // Returns a copy and leaves the source unchanged. A null source throws from the
            // Dictionary copy constructor, and the copy uses the default key comparer, not the
            // source's.
            if (keys == null)
            {
                throw new ArgumentNullException("keys");
            }

            // create the new dictionary
            var output = new Dictionary<TKey, TValue>(dictionary);

            // exclude the keys
            foreach (var key in keys)
            {
                // Remove ignores absent keys, so unknown or repeated entries in keys have no
                // effect.
                output.Remove(key);
            }

            return output;
        }
    }
}
