using System.Collections.Generic;
using System.Drawing;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// A marker interface used to label an object as a valid schema object.
    /// </summary>
    public interface IEntry
    {
        /// <summary>
        /// Gets the schema id.
        /// </summary>
        int ObjectSchemaId { get; }
        /// <summary>
        /// Gets the principal id.
        /// </summary>
        int ObjectPrincipalId { get; }
        /// <summary>
        /// Gets the name of this object.
        /// </summary>
        string ObjectName { get; }
        /// <summary>
        /// Gets the parent of the database object.
        /// </summary>
        SchemaContainer Container { get; }
        /// <summary>
        /// Gets the icon belonging to this object.
        /// </summary>
        Image Icon { get; }
        /// <summary>
        /// Gets a unique representation of this object within the context of its owning database.
        /// </summary>
        int ObjectMajorId { get; }
        /// <summary>
        /// Gets a unique representation of this ojbect within the context of its <see cref="ObjectMajorId" />.
        /// </summary>
        int ObjectMinorId { get; }
        /// <summary>
        /// The class of this database object.
        /// </summary>
        DatabaseObjectClass ObjectClass { get; }
        /// <summary>
        /// The sub class of this database ojbect.
        /// </summary>
        DatabaseObjectSubClass ObjectSubClass { get; }
        /// <summary>
        /// The referenced object collection.
        /// </summary>
        IList<SysEntry> ReferencedObjects { get; }
    }
}
