using System;
using System.ComponentModel;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// Describes a type to the host.
    /// </summary>
    public class TypeDescriptor
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TypeDescriptor"/> class.
        /// </summary>
        /// <param name="displayName">The display name.</param>
        /// <param name="fullName">The full name.</param>
        /// <exception cref="System.ArgumentNullException">Raised when <paramref name="displayName"/> or <paramref name="fullName"/> is <see langword="null"/> or empty.</exception>
        public TypeDescriptor([Localizable(false)] string displayName, [Localizable(false)] string fullName)
        {
            // Whitespace-only names are rejected as well as null or empty ones, which is stricter
            // than the CrawlerException checks.
            if (string.IsNullOrWhiteSpace(displayName))
            {
                throw new ArgumentNullException("displayName");
            }

            if (string.IsNullOrWhiteSpace(fullName))
            {
                throw new ArgumentNullException("fullName");
            }

            // Both names are fixed at construction because the setters are private.
            FullName = fullName;
            DisplayName = displayName;
        }
        
        public string DisplayName { get; private set; }

        /// <summary>
        /// Gets the full name of the type.
        /// </summary>
        /// <value>
        /// The full name of the type.
        /// </value>
        public string FullName { get; private set; }
    }
}
