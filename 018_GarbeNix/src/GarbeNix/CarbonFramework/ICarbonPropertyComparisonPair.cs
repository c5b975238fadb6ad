using System.Linq;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a comparison of two <see cref="ICarbonProperty"/> objects and their values.
    /// </summary>
    public interface ICarbonPropertyComparisonPair
    {
        /// <summary>
        /// Gets the property from the left object.
        /// </summary>
        ICarbonProperty LeftProperty { get; }

        /// <summary>
        /// Gets the name of the property.
        /// </summary>
        string PropertyKey { get; }

        /// <summary>
        /// Gets the property from the right object.
        /// </summary>
        ICarbonProperty RightProperty { get; }

        /// <summary>
        /// How the two properties compare; LeftOnly or RightOnly when the property exists on one
        /// side only.
        /// </summary>
        PairState State { get; }
    }
}
