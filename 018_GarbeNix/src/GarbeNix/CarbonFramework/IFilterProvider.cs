using System.Collections.Generic;
using GarbeNix.Common.Serialization;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Defines a provider of filters for Carbon.
    /// </summary>
    /// <remarks>
    /// The entirety of this interface is serialization-based. Serializing types are string names and boolean values.
    /// Names are namespace qualified names (<see cref="INamespacedName"/>), and if types need not be checked by
    /// name, the special <see cref="CarbonFilterProvider.Any"/> name is used.
    /// </remarks>
    public interface IFilterProvider : IXElementSerializable
    {
        /// <summary>
        /// Gets the object name filters.
        /// </summary>
        IEnumerable<FilterEntry> FilterEntries { get; }

        /// <summary>
        /// Gets the path filter entries.
        /// </summary>
        IEnumerable<PathFilterEntry> PathFilterEntries { get; }

        /// <summary>
        /// Adds an object filter, such that objects with the given type name will be excluded.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <param name="isPersistent">
        /// Determines whether the filter entry is to be included as part of the filter provider
        /// serialization process.
        /// </param>
        /// <remarks>
        /// Adding multiple filters of the same type is an idempotent operation.
        /// </remarks>
        void AddObjectFilter(string objectTypeName, bool isPersistent);

        /// <summary>
        /// Adds an object filter at the given path.
        /// </summary>
        /// <param name="parentPath">The parent path.</param>
        /// <param name="objectName">Name of the object to add the filter.</param>
        /// <param name="state">The visibility state.</param>
        /// <param name="isPersistent">
        /// Determines whether the filter entry is to be included as part of the filter provider
        /// serialization process.
        /// </param>
        void AddObjectFilter(string parentPath, string objectName, ExclusionState state, bool isPersistent);

        /// <summary>
        /// Adds an object filter, such that objects with the given type and name will be excluded.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="isPersistent">
        /// Determines whether the filter entry is to be included as part of the filter provider
        /// serialization process.
        /// </param>
        /// <remarks>
        /// Adding multiple filters of the same type is an idempotent operation.
        /// </remarks>
        void AddObjectNameFilter(string objectTypeName, string objectName, bool isPersistent);

        /// <summary>
        /// Adds a property filter, such that objects with the given type name will exclude the given property.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <param name="propertyKeyName">The property key name.</param>
        /// <param name="isPersistent">
        /// Determines whether the filter entry is to be included as part of the filter provider
        /// serialization process.
        /// </param>
        /// <remarks>
        /// Adding multiple filters of the same type is an idempotent operation.
        /// </remarks>
        void AddPropertyFilter(string objectTypeName, string propertyKeyName, bool isPersistent);

        /// <summary>
        /// Adds a property filter, such that any object will be filtered by the given property key name.
        /// </summary>
        /// <param name="propertyKeyName">The property key name.</param>
        /// <param name="isPersistent">
        /// Determines whether the filter entry is to be included as part of the filter provider
        /// serialization process.
        /// </param>
        /// <remarks>
        /// Adding multiple filters of the same type is an idempotent operation.
        /// </remarks>
        void AddPropertyFilter(string propertyKeyName, bool isPersistent);

        /// <summary>
        /// Removes an object filter, such that objects with the given type name will be allowed.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <remarks>
        /// Removing filters of a type not filtered by any means will have no effect.
        /// </remarks>
        void RemoveObjectFilter(string objectTypeName);

        /// <summary>
        /// Removes an object filter, such that objects with the given type name and
        /// object name will be allowed.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <param name="objectName">The name of the object to remove the filter.</param>
        /// <remarks>
        /// Removing filters of a type not filtered by any means will have no effect.
        /// </remarks>
        void RemoveObjectNameFilter(string objectTypeName, string objectName);

        /// <summary>
        /// Removes a property filter, such that objects with the given type name will provide
        /// the given propety.
        /// </summary>
        /// <param name="objectTypeName">The object type name.</param>
        /// <param name="propertyKeyName">The property key name.</param>
        /// <remarks>
        /// Removing filters of a type not filtered by any means will have no effect.
        /// </remarks>
        void RemovePropertyFilter(string objectTypeName, string propertyKeyName);

        /// <summary>
        /// Removes a property filter, such that objects with the given given propety are allowed.
        /// </summary>
        /// <param name="propertyKeyName">The property key name.</param>
        /// <remarks>
        /// Removing filters of a type not filtered by any means will have no effect.
        /// </remarks>
        void RemovePropertyFilter(string propertyKeyName);

        /// <summary>
        /// Determines whether to include the given object, based on its type, name, and parent.
        /// </summary>
        /// <param name="object">The object to check.</param>
        /// <returns><c>true</c> if the object is not excluded; otherwise <c>false</c>.</returns>
        /// <remarks>
        /// When the exclusion filter is re-serialized, many objects may be filtered out, including
        /// any children added later at a deeper level.
        /// </remarks>
        bool ShouldInclude(ICarbonObject @object);

        /// <summary>
        /// Determines whether to include the given object's property, based on its type and name.
        /// </summary>
        /// <param name="object">The object with the matched property.</param>
        /// <param name="property">The property to match.</param>
        /// <returns><c>true</c> if the property is not excluded; otherwise <c>false</c>.</returns>
        bool ShouldInclude(ICarbonObject @object, ICarbonProperty property);

        /// <summary>
        /// Determines whether to include the given object type name.
        /// </summary>
        /// <param name="objectTypeName">The object type name to check.</param>
        /// <returns><c>true</c> if the object is not excluded; otherwise <c>false</c>.</returns>
        bool ShouldIncludeObject(string objectTypeName);

        /// <summary>
        /// Determines whether to include the given object based on its type, name, and parent.
        /// </summary>
        /// <param name="objectTypeName">The object type name to check.</param>
        /// <param name="objectName">The object name to check.</param>
        /// <param name="parent">The parent of the object.</param>
        /// <returns><c>true</c> if the object is not excluded; otherwise <c>false</c>.</returns>
        bool ShouldIncludeObject(string objectTypeName, string objectName, ICarbonObject parent);

        /// <summary>
        /// Determines whether to include the given object's property, based on its type and name.
        /// </summary>
        /// <param name="object">The object with the matched property.</param>
        /// <param name="propertyName">The property to match.</param>
        /// <returns><c>true</c> if the property is not excluded; otherwise <c>false</c>.</returns>
        bool ShouldIncludeProperty(ICarbonObject @object, string propertyName);
    }
}
