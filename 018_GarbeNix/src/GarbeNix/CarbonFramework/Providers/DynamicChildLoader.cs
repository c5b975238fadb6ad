using System.Collections.Generic;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// A function for creating a child hierarchy based on a type.
    /// </summary>
    /// <param name="parent">The parent node in the tree that this object is a child of.</param>
    /// <param name="excludedTypes">Any type names that should be excluded in the load.</param>
    /// <returns>An enumerable of child <see cref="DynamicCarbonObjectNode"/> objects.</returns>
    public delegate IEnumerable<DynamicCarbonObjectNode> DynamicChildLoader(DynamicCarbonObjectNode parent, ISet<string> excludedTypes);
}
