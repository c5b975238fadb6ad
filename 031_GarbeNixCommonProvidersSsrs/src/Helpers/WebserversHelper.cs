using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Helpers {
    /// <summary>
    ///     Encapsulates the ability to perform operations such as sorting or filtering against a collection of <see cref="Webserver"/>s.
    /// </summary>
    public static class WebserversHelper {
        /// <summary>
        ///     Initializes the <see cref="WebserversHelper"/> class.
        /// </summary>
        static WebserversHelper() {
        }

        /// <summary>
        ///     Returns the distinct values from the collection.
        /// </summary>
        /// <param name="webservers">The collection of webservers to distinctly filter.</param>
        /// <returns>A collection of webservers that are distinct.</returns>
        /// <exception cref="ArgumentNullException">Thrown when the collection reference is null.</exception>
        public static IEnumerable<Webserver> GetDistinctWebservers(this IEnumerable<Webserver> webservers) {
            // Validate the argument.
            if(webservers == null)
                throw new ArgumentNullException("webservers");

            // Now call the algorithm and capture the results.
            var comparer = new WebserverEqualityComparer();
            // Distinct is deferred and keeps the first occurrence of each alias and URI pair,
            // compared case-insensitively.
            return webservers.Distinct(comparer);
        }
    }
}
