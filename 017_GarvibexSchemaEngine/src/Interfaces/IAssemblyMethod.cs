using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an assembly method. 
    /// </summary>
    public interface IAssemblyMethod
    {
        /// <summary>
        /// Gets the name of this method.
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Gets a value indicating whether this method is static. 
        /// </summary>
        bool IsStatic { get; }
        /// <summary>
        /// Gets the name of the type into which this method is declared. 
        /// </summary>
        string QualifiedParentName { get; }
        /// <summary>
        /// Gets the parameters of this method. 
        /// </summary>
        IList<SysAssemblyMethodParameter> Parameters { get; }
        /// <summary>
        /// The return type of this method.
        /// </summary>
        SysAssemblyMethodParameter ReturnParameter { get; }
    }
}
