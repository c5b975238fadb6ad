using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text;
using JetBrains.Annotations;

namespace GarbeNix.Common.Helper
{
    public static class EnumerableExtensions
    {
        [DebuggerStepThrough]
        public static void Each<T>(this IEnumerable<T> enumerable, Action<T> action)
        {
            if (enumerable == null)
                throw new ArgumentNullException(nameof(enumerable));
            if (action == null)
                throw new ArgumentNullException(nameof(action));

            foreach (var item in enumerable)
            {
                action(item);
            }
        }

        /// <summary>
        /// Yields the node first, then each child's subtree depth-first. Evaluation is lazy, and a
        /// cycle recurses without end.
        /// </summary>
        public static IEnumerable<T> Flatten<T>(this T enumerable) where T : IEnumerable<T>
        {
            yield return enumerable;

            foreach (var child in enumerable.SelectMany(x => x.Flatten()))
            {
                yield return child;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is appropriate.")]
        public static IEnumerable<T> Flatten<T>(this T item, Func<T, IEnumerable<T>> childSelector)
        {
            yield return item;
            var enumerator = childSelector(item);
            // A null child sequence marks a leaf, so the node alone is yielded.
            if (enumerator == null)
                yield break;

            foreach (var child in enumerator.SelectMany(cs => cs.Flatten(childSelector)))
            {
                yield return child;
            }
        }

        public static String ToCsv<T>(this IEnumerable<T> enumerable,
                                      Boolean isToUppercase)
        {
            if (enumerable == null)
                throw new ArgumentNullException(nameof(enumerable));

            var sbResults = new StringBuilder();
            if (isToUppercase)
            {
                foreach (var item in enumerable)
                {
                    // A null item throws NullReferenceException here, while the other branch
                    // formats it as empty.
                    sbResults.AppendFormat("{0},", item.ToString().ToUpper(CultureInfo.CurrentCulture));
                }
            }
            else
            {
                foreach (var item in enumerable)
                {
                    sbResults.AppendFormat("{0},", item);
                }
            }

            // Remove the trailing comma from the previous.
            return (sbResults.Length <= 0) ? String.Empty : sbResults.Remove(sbResults.Length - 1, 1).ToString();
        }

        /// <summary>
        /// Determines whether or not there are any elements in the collection.
        /// </summary>
        /// <typeparam name="T">The type of the collection.</typeparam>
        /// <param name="enumerable">The collection to evaluate.</param>
        /// <returns>True if there are no elements in the collection.</returns>
        [Pure] 
        public static Boolean None<T>(this IEnumerable<T> enumerable)
        {
            // A null enumerable throws from Any, not from this method.
            return !enumerable.Any();
        }

        /// <summary>
        /// Determines whether or not an element in the collection satisfies the query condition.
        /// </summary>
        /// <typeparam name="T">The type of the collection.</typeparam>
        /// <param name="enumerable">The collection to evaluate.</param>
        /// <param name="query">A function to test each element against.</param>
        /// <returns>True if an element could be found that matches the query condition.</returns>
        [Pure]
        public static Boolean None<T>(this IEnumerable<T> enumerable,
                                      Func<T, Boolean> query)
        {
            return !enumerable.Any(query);
        }
    }
}
