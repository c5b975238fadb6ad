using System.Collections.Generic;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// A function for reading a hierarchy of objects of an unknown types and reporting them
    /// as strongly-typed <see cref="DynamicCarbonObjectNode"/> instances to be converted
    /// to <see cref="CarbonObject"/> instances.
    /// </summary>
    /// <typeparam name="T">The generic type to convert.</typeparam>
    /// <param name="originalObject">The object to read from.</param>
    /// <param name="parent">The parent node in the tree that this object is a child of.</param>
    /// <param name="excludedTypeNames">Any type names that should be excluded in the read process.</param>
    /// <returns>An enumerable of strongly typed <see cref="DynamicCarbonObjectNode"/> objects.</returns>
    public delegate IEnumerable<DynamicCarbonObjectNode> DynamicObjectReader<in T>(T originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames);
}
