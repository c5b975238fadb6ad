namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an assembly property. 
    /// </summary>
    public interface IAssemblyProperty
    {
        /// <summary>
        /// Gets the name of this property.
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Gets the type name of this property. 
        /// </summary>
        string TypeName { get; }
        /// <summary>
        /// Gets a value indicating whether this property can be read. 
        /// </summary>
        bool CanRead { get; }
        /// <summary>
        /// Gets a value indicating whether this property can be written to. 
        /// </summary>
        bool CanWrite { get; }
        /// <summary>
        /// Gets a value indicating whether or not this property is static.
        /// </summary>
        bool IsStatic { get; }
    }
}
