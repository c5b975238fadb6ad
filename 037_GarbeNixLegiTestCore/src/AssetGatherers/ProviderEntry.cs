using System;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Provider entries for a ADO.NET connection.
    /// </summary>
    public class ProviderEntry
    {
        private readonly string _name;
        private string _invariantName;

        /// <summary>
        /// Constructor taking names for the provider.
        /// </summary>
        /// <param name="name">A human readable name of this provider.</param>
        /// <param name="invariantName">The invariant name, such as System.Data.SqlClient</param>
        public ProviderEntry(string name, string invariantName)
        {
            // Whitespace-only names are rejected as well as null, even though the exception type
            // names only null.
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            // Same rule as for the name: the invariant name must contain non-whitespace text.
            if (string.IsNullOrWhiteSpace(invariantName))
            {
                throw new ArgumentNullException("invariantName");
            }

            _name = name;
            InvariantName = invariantName;
        }

        /// <summary>
        /// Gets the human readable name of this provider, is typically not invariant.
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
        }

        /// <summary>
        /// Gets the invariant name of this provide is typically not human readable but
        /// allows portability.
        /// </summary>
        public string InvariantName
        {
            get
            {
                return _invariantName;
            }

            // The invariant name is set only in the constructor, so an entry cannot change after
            // it is created.
            private set
            {
                _invariantName = value;
            }
        }

        /// <summary>
        /// This function provides the string representation of this provider entry.
        /// This is the same as the name.
        /// </summary>
        /// <returns>The string representation of this provider entry.  Equals Name.</returns>
        public override string ToString()
        {
            // Returning Name lets list and combo controls show the readable name without a display
            // template.
            return Name;
        }
    }
}
