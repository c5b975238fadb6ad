using System.Collections.Generic;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an object that can resolved the requested schema container
    /// </summary>
    public interface IContainerResolver
    {
        /// <summary>
        /// A method that resolves a specific schema container.
        /// </summary>
        /// <param name="serverName">The server name</param>
        /// <param name="databaseName">The database name</param>
        /// <returns>The matching container for the provided database</returns>
        SchemaContainer ResolveContainer(string serverName, string databaseName);

        /// <summary>
        /// Gets the comparison options associatied with the target container resolver.
        /// </summary>
        ComparisonOptions ComparisonOptions { get; }
        
        /// <summary>
        /// Gets the collection of available schema containers.
        /// </summary>
        IEnumerable<SchemaContainer> Containers { get; }
    }
}
