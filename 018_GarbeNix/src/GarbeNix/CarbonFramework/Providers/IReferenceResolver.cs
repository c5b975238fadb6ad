namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// Defines the action to take when discovering objects that need to be heavily linked,
    /// in various formats.
    /// </summary>
    public interface IReferenceResolver
    {
        /// <summary>
        /// Adds a deferred reference object.
        /// </summary>
        /// <typeparam name="T">The generic type to track.</typeparam>
        /// <param name="targetObject">The original object.</param>
        /// <param name="referenceKey">The reference key name.</param>
        /// <param name="referenceType">The reference type.</param>
        /// <param name="parentObject">The parent object.</param>
        void AddDeferredReference<T>(T targetObject, string referenceKey, string referenceType, ICarbonObject parentObject);

        /// <summary>
        /// Adds an object to the object tracker.
        /// </summary>
        /// <typeparam name="T">The generic type to track.</typeparam>
        /// <param name="targetObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        void AddObjectLink<T>(T targetObject, ICarbonObject carbonObject);

        /// <summary>
        /// Creates all queued object references.
        /// </summary>
        void CreateReferences();
    }
}
