using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Finds the types a text value can be read as, with the invariant culture and the same rules
    /// as the type converters that <see cref="FlatFileDataReader"/> reads the values with.
    /// </summary>
    internal static class SimplisticTypeProber {
        /// <summary>
        /// The probed types, from the most specific to the most general; string always fits.
        /// </summary>
        public static readonly IList<Type> ProbedTypes = new[] {
            typeof(bool), typeof(int), typeof(long), typeof(decimal), typeof(double), typeof(DateTime), typeof(Guid), typeof(string)
        };

        /// <summary>
        /// Gets the most specific type of each value of a row; an empty value is a string.
        /// </summary>
        public static IEnumerable<Type> GetTypeSet(IEnumerable<string> values) {
            return values.Select(value => string.IsNullOrEmpty(value) ? typeof(string) : ProbedTypes.First(type => CanParse(value, type)));
        }

        /// <summary>
        /// Gets whether the value can be read as the type.
        /// </summary>
        public static bool CanParse(string value, Type type) {
            var culture = CultureInfo.InvariantCulture;
            if (type == typeof(string)) {
                return true;
            }
            if (type == typeof(bool)) {
                return bool.TryParse(value, out _);
            }
            if (type == typeof(int)) {
                return int.TryParse(value, NumberStyles.Integer, culture, out _);
            }
            if (type == typeof(long)) {
                return long.TryParse(value, NumberStyles.Integer, culture, out _);
            }
            if (type == typeof(decimal)) {
                return decimal.TryParse(value, NumberStyles.Float, culture, out _);
            }
            if (type == typeof(double)) {
                return double.TryParse(value, NumberStyles.Float, culture, out _);
            }
            if (type == typeof(DateTime)) {
                return DateTime.TryParse(value, culture, DateTimeStyles.None, out _);
            }
            if (type == typeof(Guid)) {
                return Guid.TryParse(value, out _);
            }
            return false;
        }
    }
}
