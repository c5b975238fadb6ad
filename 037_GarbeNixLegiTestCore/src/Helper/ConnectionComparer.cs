namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using Contracts.Core;

    /// <summary>
    /// Used to compare two <see cref="IConnection"/>
    /// to see if they are equal by string.
    /// </summary>
    public class ConnectionComparer : IEqualityComparer<IConnection>
    {
        /// <summary>
        /// Determines if two connections are equal based
        /// on their string data.
        /// </summary>
        /// <param name="x">The first connection.</param>
        /// <param name="y">The second connection.</param>
        /// <returns>A value indicating whether the instances are equal or not.</returns>
        public bool Equals(IConnection x, IConnection y)
        {
            // They are both null, they are equal.
            if (x == null && y == null)
            {
                // Both null counts as equal, as the IEqualityComparer contract requires.
                // GetHashCode below would throw on null.
                return true;
            }

            // Only one is null, they are not equal.
            if (x == null || y == null)
            {
                return false;
            }

            // Compare the string data to determine
            // if they are equal or not.
            return string.Equals(x.ConnectionString, y.ConnectionString, StringComparison.Ordinal)
                && string.Equals(x.ProviderInvariantName, y.ProviderInvariantName, StringComparison.Ordinal);
        }

        /// <summary>
        /// Gets a hash code for the supplied object instance.
        /// </summary>
        /// <param name="obj">The object instance to calculate the hash code of.</param>
        /// <returns>The hash code.</returns>
        public int GetHashCode(IConnection obj)
        {
            // Null obj parameter.
            if (obj == null)
            {
                throw new ArgumentNullException("obj");
            }

            // XOR of the connection string and provider name hashes, with null counting as 0.
            // Because XOR is symmetric, swapping the two values gives the same hash.
            return
                (obj.ConnectionString == null ? 0 : obj.ConnectionString.GetHashCode())
                ^
                (obj.ProviderInvariantName == null ? 0 : obj.ProviderInvariantName.GetHashCode());
        }
    }
}
