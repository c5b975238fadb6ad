using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// A schema object that is the destination of an <see cref="IResolvableObject"/> object.
    /// </summary>
    public interface IResolvableTarget
    {
        /// <summary>
        /// Gets the resolved object from this object.
        /// </summary>
        /// <param name="resolvableObject">The object whose schema has been resolved.</param>
        IResolvedObject GetResolvedObject(IResolvableObject resolvableObject);
    }
}
