using System;
using System.Collections.Generic;

namespace GarbeNix.Common.Helper
{
    public static class DictionaryExtensions
    {
        /// <summary>
        /// Attempts to get the value associated with the specified key, returning a default value if the key does not exist.
        /// </summary>
        /// <param name="dictionary">The dictionary to extend</param>
        /// <param name="key">The key whose value to get</param>
        /// <param name="output">When this method returns, the value associated with the specified key, if the key is found; otherwise, dictionary specified default value of TValue.</param>
        public static Boolean TryGetValueAs<TKey, TValue, TCast>(this Dictionary<TKey, TValue> dictionary,
                                                          TKey key,
                                                          out TCast output) where TCast : class
        {
            if (dictionary == null)
                throw new ArgumentNullException(nameof(dictionary));

            if (dictionary.TryGetValue(key,
                                       out TValue value))
            {
                // A value that is present but not a TCast, including a null value, is reported as
                // not found.
                if (value is TCast result)
                {
                    output = result;
                    return true;
                }
            }

            // TCast is a reference type, so the output is always null on failure.
            output = default(TCast);
            return false;
        }

        /// <summary>
        /// If the key cannot be found in this dictionary, adds it. Otherwise, ignore it.
        /// </summary>
        /// <typeparam name="TKey">The key type.</typeparam>
        /// <typeparam name="TValue">The value type.</typeparam>
        /// <param name="dictionary">The dictionary on which to perform the Add operation.</param>
        /// <param name="key">The key whose value to set.</param>
        /// <param name="value">The value to associate with the key.</param>
        public static void AddIfNotExists<TKey, TValue>(this Dictionary<TKey, TValue> dictionary,
                                                        TKey key,
                                                        TValue value)
        {
            if (dictionary == null)
                throw new ArgumentNullException(nameof(dictionary));

            // An existing value is left untouched rather than overwritten, unlike the indexer.
            if (!dictionary.ContainsKey(key))
                dictionary.Add(key,
                               value);
        }

        /// <summary>
        /// Returns a copy without the given keys; the source dictionary is not changed.
        /// </summary>
        public static Dictionary<TKey, TValue> GetException<TKey, TValue>(this Dictionary<TKey, TValue> dictionary,
                                                                          IEnumerable<TKey> keys)
        {
            if (keys == null)
                throw new ArgumentNullException(nameof(keys));

            // A null dictionary makes this constructor throw ArgumentNullException for its own
            // parameter, not for the dictionary argument.
            var newdictionary = new Dictionary<TKey, TValue>(dictionary);

            foreach (var key in keys)
            {
                var key1 = key;
                // Keys that are missing, or repeated in keys, are ignored, since Remove simply
                // returns false.
                newdictionary.Remove(key1);
            }

            return newdictionary;
        }
    }
}
