namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Comparer for ITestResource instances.
    /// </summary>
    public class TestResourceEqualityComparer : IEqualityComparer<GarbeNix.LegiTest.Contracts.Core.ITestResource>
    {
        /// <summary>
        /// Tests for equality.  Returns true if the hash codes of both resources match, false otherwise.
        /// </summary>
        public bool Equals(GarbeNix.LegiTest.Contracts.Core.ITestResource x, GarbeNix.LegiTest.Contracts.Core.ITestResource y)
        {
            if (x == null && y == null)
            {
                return true;
            }

            if (x == null || y == null)
            {
                return false;
            }

            // Equality rests only on the combined hash, so two different resources whose XOR
            // hashes collide are treated as equal.
            return GetHashCode(x) == GetHashCode(y);
        }

        /// <summary>
        /// Gets the hashcode representing the object.
        /// </summary>
        public int GetHashCode(GarbeNix.LegiTest.Contracts.Core.ITestResource obj)
        {
            if (obj == null)
            {
                throw new ArgumentNullException("obj");
            }

            // A null part contributes 0. XOR is order-insensitive, so swapping values between two
            // fields gives the same hash.
            return (obj.ResourceKey == null ? 0 : obj.ResourceKey.GetHashCode())
                    ^ (obj.TypeName == null ? 0 : obj.TypeName.GetHashCode())
                    ^ (obj.TypeFriendlyName == null ? 0 : obj.TypeFriendlyName.GetHashCode())
                    ^ (obj.EmittingElement == null ? 0 : ((Contracts.Core.INamedComponent)obj.EmittingElement).UniqueId.GetHashCode());
        }
    }
}
