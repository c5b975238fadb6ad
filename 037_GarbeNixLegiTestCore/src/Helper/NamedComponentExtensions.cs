/*
 * Builds names that do not collide, case-insensitively, with existing names by appending a " (n)"
 * counter, first stripping any counter already present so numbering restarts from the root name.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class NamedComponentExtensions
    {
        /// <summary>
        /// Group 1 is the text before a trailing "(digits)"; the greedy .+ keeps the preceding
        /// space, which callers remove with TrimEnd.
        /// </summary>
        private static readonly Regex DuplicateNameTrimmer = new Regex(@"^(.+)\s*\([0-9]+\)$");

        public static void AssignUniqueName<T>(this T element, IEnumerable<T> targetGroup) where T : INamedComponent
        {
            element.Name = element.GetUniqueName(targetGroup, e => e.Name);
        }

        public static string GetUniqueName<T>(this T element, IEnumerable<T> targetGroup, Func<T, string> nameSelector)
        {
            if (nameSelector == null)
            {
                throw new ArgumentNullException("nameSelector");
            }

            var nameRoot = nameSelector(element);
            var desiredName = nameRoot;

            var duplicateNameTrimmings = DuplicateNameTrimmer.Matches(nameSelector(element)).OfType<Match>().FirstOrDefault();
            if (duplicateNameTrimmings != null)
            {
                nameRoot = duplicateNameTrimmings.Groups[1].Value.TrimEnd();
            }

            // The element itself is excluded by reference, so its own current name never counts as
            // a collision.
            var elementGroupNames = new HashSet<string>(targetGroup
                .Where(x => (object)x != (object)element)
                .Select(nameSelector), StringComparer.OrdinalIgnoreCase);

            var counter = 1;
            // The original name is kept if free; otherwise suffixes start at 2. With "Step" and
            // "Step (2)" taken, "Step" becomes "Step (3)".
            while (elementGroupNames.Contains(desiredName))
            {
                desiredName = String.Format(CultureInfo.CurrentCulture, "{0} ({1})", nameRoot, ++counter);
            }

            return desiredName;
        }

        public static string GetUniqueString(string desiredValue, IEnumerable<string> existingValues)
        {
            var currentValue = desiredValue;
            var duplicateNameTrimmings = DuplicateNameTrimmer.Matches(desiredValue).OfType<Match>().FirstOrDefault();
            if (duplicateNameTrimmings != null)
            {
                desiredValue = duplicateNameTrimmings.Groups[1].Value.TrimEnd();
            }

            var counter = 1;
            // No value is excluded here, unlike GetUniqueName, so the caller must leave the
            // current value out of existingValues.
            var values = new HashSet<string>(existingValues, StringComparer.OrdinalIgnoreCase);

            while (values.Contains(currentValue))
            {
                currentValue = string.Format(CultureInfo.CurrentCulture, "{0} ({1})", desiredValue, ++counter);
            }

            return currentValue;
        }
    }
}
