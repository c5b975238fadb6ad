namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// A function for converting an object of generic type to a <see cref="ICarbonObject"/> object.
    /// </summary>
    /// <typeparam name="T">The generic type to convert.</typeparam>
    /// <param name="originalObject">The original object to evaluate.</param>
    /// <param name="carbonObject">The carbon object to populate. This could be a dynamic object that holds an instance as a property.</param>
    /// <param name="filterProvider">An implementation of <see cref="IFilterProvider"/> to identify filtered items that will not be converted.</param>
    /// <param name="reporter">An implementation of <see cref="IProgressReporter"/> to send update events to.</param>
    /// <param name="referenceResolver">An implementation of <see cref="IReferenceResolver"/> to resolve deferred references when this conversion is complete.</param>
    /// <param name="itemIndex">The index number of the item being processed.</param>
    /// <param name="itemsCount">The total item count.</param>
    /// <returns>The carbon object wrapper instance.</returns>
    public delegate ICarbonObject CarbonConverter<in T>(T originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount);
}
