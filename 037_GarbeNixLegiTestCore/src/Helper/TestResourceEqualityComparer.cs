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
        /// Tests for equality.  Returns true if the identifying fields of both resources match, false otherwise.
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

            // Equality compares each field that contributes to the hash.
            return object.Equals(x.ResourceKey, y.ResourceKey)
                   && object.Equals(x.TypeName, y.TypeName)
                   && object.Equals(x.TypeFriendlyName, y.TypeFriendlyName)
                   && object.Equals(UniqueIdOf(x), UniqueIdOf(y));
        }

        private static object UniqueIdOf(GarbeNix.LegiTest.Contracts.Core.ITestResource obj)
        {
            return obj.EmittingElement == null ? null : (object)obj.EmittingElement.UniqueId;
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
                    ^ (obj.EmittingElement == null ? 0 : obj.EmittingElement.UniqueId.GetHashCode());
        }
    }
}
