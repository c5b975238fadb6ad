using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// A tabular object that allows DML.
    /// </summary>
    public interface IDataStorageObject : ITabularObject
    {
        /// <summary>
        /// Gets the index collection.
        /// </summary>
        IEnumerable<SysIndexObject> Indexes { get; }
        
        /// <summary>
        /// Gets the trigger collection.
        /// </summary>
        IEnumerable<SysEntry> Triggers { get; }

        /// <summary>
        /// Gets the full-text index, if any, associated with this data storage object.
        /// </summary>
        SysFullTextIndex FullTextIndex { get; }

        /// <summary>
        /// Gets a value indicating whether or not this table has the <c>insertable</c> sub type.
        /// </summary>
        bool IsInsertable { get; }

        /// <summary>
        /// Gets a value indicating whether or not this table has the <c>updateable</c> sub type.
        /// </summary>
        bool IsUpdatable { get; }

        /// <summary>
        /// Gets a value indicating whether or not this table has the <c>deleteable</c> sub type.
        /// </summary>
        bool IsDeletable { get; }
    }
}
