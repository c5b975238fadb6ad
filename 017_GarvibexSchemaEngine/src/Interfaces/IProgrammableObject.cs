using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an object that has programming logic.
    /// </summary>
    public interface IProgrammableObject : ISchemaScopedObject
    {
        /// <summary>
        /// Gets the available parameters for this programmable object. 
        /// </summary>
        IEnumerable<SysParameter> Parameters { get; }
        /// <summary>
        /// Gets a value indicating whether or not the parameter list must have brackets around it.
        /// </summary>
        bool ParameterListRequiresBrackets { get; }
    }
}
