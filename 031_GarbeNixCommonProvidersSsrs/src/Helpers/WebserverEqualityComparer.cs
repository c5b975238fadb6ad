using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Helpers {
    /// <summary>
    ///     Encapsulates the logic necessary to determine equality between two webserver locations.
    /// </summary>
    public class WebserverEqualityComparer : IEqualityComparer<Webserver> {
        /// <summary>
        ///     Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="x">The first object of type webserver to compare.</param>
        /// <param name="y">The second object of type webserver to compare.</param>
        /// <returns>
        ///     <c>true</c> if the specified objects are equal; otherwise, <c>false</c>.
        /// </returns>
        public Boolean Equals(Webserver x, Webserver y) {
            // Null never equals anything, even another null, so Distinct keeps every null entry.
            if((x == null) || (y == null))
                return false;

            // Get the alias and uri text defined for both webservers.
            var alias1 = x.Alias ?? String.Empty;
            // A null URI compares as an empty string, so two entries with the same alias and no
            // URI are equal.
            var uri1 = x.WebserverUri == null ? String.Empty : x.WebserverUri.ToString();

            var alias2 = y.Alias ?? String.Empty;
            var uri2 = y.WebserverUri == null ? String.Empty : y.WebserverUri.ToString();

            // Both the alias and the URI text must match, ignoring case; a matching alias alone is
            // not enough.
            return (String.Compare(alias1, alias2, StringComparison.OrdinalIgnoreCase) == 0) && (String.Compare(uri1, uri2, StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        ///     Returns a hash code for this object.
        /// </summary>
        /// <param name="obj">The webserver object instance to retrieve the hash code from.</param>
        /// <returns>
        ///     A 32-bit signed integer hash code.
        /// </returns>
        public Int32 GetHashCode(Webserver obj) {
            // Null returns 0; this is consistent because Equals never matches null.
            if(obj == null)
                return 0;

            // Upper-casing makes the hash agree with the case-insensitive ordinal compare in
            // Equals.
            var alias = obj.Alias == null ? String.Empty : obj.Alias.ToUpperInvariant();
            var uri = obj.WebserverUri == null ? String.Empty : obj.WebserverUri.ToString().ToUpperInvariant();
            // Because XOR commutes, swapping alias and URI text gives the same hash, which means a
            // collision but not false equality.
            return 0x25 ^ alias.GetHashCode() ^ uri.GetHashCode();
        }
    }
}
