using System.Collections.Generic;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an assembly type containing properties. 
    /// </summary>
    public interface IAssemblyPropertyContainer
    {
        /// <summary>
        /// Gets the type information for the properties defined on this type.
        /// </summary>
        IEnumerable<IAssemblyProperty> Properties { get; }
    }
}
