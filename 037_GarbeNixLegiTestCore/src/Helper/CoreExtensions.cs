using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Small extension methods that the core's collections, strings and exceptions are called with.
    /// </summary>
    internal static class CoreExtensions
    {
        /// <summary>Adds each item to the collection, in order.</summary>
        public static void AddRange<T>(this ICollection<T> collection, IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                collection.Add(item);
            }
        }

        /// <summary>Removes every item matching the predicate; returns how many were removed.</summary>
        public static int RemoveAll<T>(this IList<T> list, Func<T, bool> predicate)
        {
            var removed = 0;
            for (var i = list.Count - 1; i >= 0; i--)
            {
                if (predicate(list[i]))
                {
                    list.RemoveAt(i);
                    removed++;
                }
            }
            return removed;
        }

        /// <summary>The index of the first item matching the predicate, or -1.</summary>
        public static int IndexOf<T>(this IEnumerable<T> items, Func<T, bool> predicate)
        {
            var index = 0;
            foreach (var item in items)
            {
                if (predicate(item))
                {
                    return index;
                }
                index++;
            }
            return -1;
        }

        /// <summary>string.Format with the invariant culture.</summary>
        public static string FormatInvariant(this string format, params object[] args)
        {
            return string.Format(CultureInfo.InvariantCulture, format, args);
        }

        /// <summary>
        /// The type, message and stack trace of the exception and of each inner exception, outermost first.
        /// </summary>
        public static string GetUnwoundStackTraces(this Exception exception)
        {
            var builder = new StringBuilder();
            for (var current = exception; current != null; current = current.InnerException)
            {
                if (builder.Length > 0)
                {
                    builder.AppendLine("--- Inner exception ---");
                }
                builder.AppendLine(current.GetType().FullName + ": " + current.Message);
                builder.AppendLine(current.StackTrace);
            }
            return builder.ToString();
        }
    }
}
