using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an object that may be the target of an index.
    /// </summary>
    public interface IIndexObject 
    {
        /// <summary>
        /// Gets the indexed columns belonging to the underlying index.
        /// </summary>
        IEnumerable<SysIndexColumn> IndexedColumns { get; }
        /// <summary>
        /// Gets the object being indexed.
        /// </summary>
        IEnumerable<SysColumn> IndexedObjectColumns { get; }
        /// <summary>
        /// Gets the parent object of this entity, as defined by the database schema.
        /// </summary>
        SysEntry ParentObject { get;}
    }
}
