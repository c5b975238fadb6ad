namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an assembly object. 
    /// </summary>
    public interface IAssemblyEntry : IEntry
    {
        /// <summary>
        /// Gets the assembly id.
        /// </summary>
        int AssemblyId { get; }
    }
}
