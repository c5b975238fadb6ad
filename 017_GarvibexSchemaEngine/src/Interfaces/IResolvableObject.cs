using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces
{
    using Enumerations;

    /// <summary>
    /// An object that can resolve its own schema.
    /// </summary>
    public interface IResolvableObject : IEntry
    {
        /// <summary>
        /// Resolves the ddl dependency caused by this object.
        /// </summary>
        /// <param name="options">Comparison options to use while resolving this dependency.</param>
        IResolvedObject Resolve(ComparisonOptions options);

        /// <summary>
        /// Resolves the ddl dependency caused by this object.
        /// </summary>
        /// <param name="resolver">Container resolver.</param>
        IResolvedObject Resolve(IContainerResolver resolver);

        /// <summary>
        /// Gets the name of the referenced object.
        /// </summary>
        string BaseObjectName { get; }
    }
}
