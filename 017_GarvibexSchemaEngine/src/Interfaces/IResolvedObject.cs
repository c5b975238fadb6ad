using Garvibex.SchemaEngine.SchemaElements;
namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// An object that has a reference to both the entity and base entity that it depends on.
    /// </summary>
    public interface IResolvedObject
    {
        /// <summary>
        /// Gets the actual object that was referenced by the <see cref="ResolvableObject" />.
        /// </summary>
        SysEntry BaseObject { get; }

        /// <summary>
        /// Gets the name of the referenced object.
        /// </summary>
        string BaseObjectName { get; }

        /// <summary>
        /// Gets the object that required resolution.
        /// </summary>
        IResolvableObject ResolvableObject { get; }
    }
}
