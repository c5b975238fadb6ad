using System.Collections.Generic;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an assembly type containing methods.
    /// </summary>
    public interface IAssemblyMethodContainer
    {
        /// <summary>
        /// Gets a collection method information objects for the methods defined in the reflected type that match the specified binding constraints. 
        /// </summary>
        IEnumerable<IAssemblyMethod> Methods { get; }
        /// <summary>
        /// Gets a value indicating whether to return only static method information. 
        /// </summary>
        bool StaticOnly { get; }
    }
}
