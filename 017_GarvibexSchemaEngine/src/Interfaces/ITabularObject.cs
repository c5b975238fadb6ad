using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an object that has columns.
    /// </summary>
    public interface ITabularObject : ISchemaScopedObject
    {
        /// <summary>
        /// Gets the visible tabular object columns.
        /// </summary>
        IEnumerable<SysColumn> Columns { get; }
    }
}
