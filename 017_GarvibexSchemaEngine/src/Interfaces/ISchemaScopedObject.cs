using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// Represents an entry who's name is partially defined by schema name belonging to a parent entity.
    /// </summary>
    public interface ISchemaScopedObject : IEntry
    {
        /// <summary>
        /// Gets the parent of the database object.
        /// </summary>
        SysEntry ParentObject { get; }
        /// <summary>
        /// Gets a value indicatiing if the current object is the parent of the target.
        /// </summary>
        /// <param name="dse">The object in question</param>
        /// <returns>True if the current object is the parent of the target</returns>
        bool IsParentOf(SysEntry dse);
        /// <summary>
        /// Gets the schema's id.
        /// </summary>
        int ParentObjectMajorId { get; }
        /// <summary>
        /// Gets the name of the object's schema.
        /// </summary>
        string ObjectSchemaName { get; }
        /// <summary>
        /// Gets the name of the object's owner.
        /// </summary>
        string ObjectOwnerName { get; }
        /// <summary>
        /// Gets the object's qualified name, containing both the object's name and schema name as nameobject.name.
        /// </summary>
        string ObjectQualifiedName { get; }
        /// <summary>
        /// Gets the object's noun representation.
        /// </summary>
        string RepresentativeNoun { get; }
        /// <summary>
        /// Gets the object's noun plural representation.
        /// </summary>
        string RepresentativePlural { get; }
        /// <summary>
        /// Gets a value indicating whether or not this object is part of the comparison process.
        /// </summary>
        bool IsComparable { get; }
        /// <summary>
        /// Gets the extended property collection for this object.
        /// </summary>
        List<SysExtendedProperty> ExtendedProperties { get; }

        /// <summary>
        /// Gets the binding permission collection for this object.
        /// </summary>
        IEnumerable<SysPermission> Permissions { get; }
    }
}
