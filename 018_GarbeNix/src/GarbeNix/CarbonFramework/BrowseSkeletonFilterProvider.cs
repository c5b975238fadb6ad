namespace GarbeNix.CarbonFramework
{    
    using System;
    using System.Collections.Generic;
    using System.Xml.Linq;

    using CarbonComparison;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    /// <summary>
    /// A filter that guarantees that only objects that support the Data Management Browser
    /// are included in the tree.
    /// </summary>
    public class BrowseSkeletonFilterProvider : FilterStore, IFilterProvider, IXElementSerializable
    {
        /// <summary>
        /// Initialize an instance of BrowseSkeletonFilterProvider
        /// </summary>
        /// <param name="typesToExclude">The list of object types to exclude from display.</param>
        public BrowseSkeletonFilterProvider(IEnumerable<string> typesToExclude)
        {
            if (typesToExclude != null)
            {
                // A null list leaves the filter with no exclusions, so every object type is shown.
                typesToExclude.Each(this.AddObjectFilterInternal);
            }
        }

        /// <summary>
        /// Retrieves a serializable collection of <see cref="FilterEntry"/> objects.
        /// </summary>
        /// <returns>A collection of <see cref="FilterEntry"/> objects.</returns>
        public IEnumerable<FilterEntry> FilterEntries 
        { 
            get
            { 
                // Passes false to the FilterStore method; path filters are exposed separately
                // below.
                return RetrieveFilterEntries(false);
            }
        }

        /// <summary>
        /// Retrieves a serializable collection of <see cref="PathFilterEntry"/> objects.
        /// </summary>
        /// <returns>A collection of <see cref="PathFilterEntry"/> objects.</returns>
        public IEnumerable<PathFilterEntry> PathFilterEntries 
        { 
            get
            { 
                return this.PathFilters.Values; 
            }
        }

        /// <summary>
        /// Adds a new object type filter to the list of filters that can be excluded.
        /// </summary>
        /// <param name="objectTypeName">The object type to filter.</param>
        /// <param name="isPersistent">A value indicating whether the object filter is persistent in nature.</param>
        /// <exception cref="ArgumentNullException">
        /// Thrown whenever <paramref name="objectTypeName"/> is null or empty.
        /// </exception>
        public void AddObjectFilter(string objectTypeName, bool isPersistent)
        {
            // The isPersistent flag is ignored; every added type is handled the same way by the
            // base store.
            this.AddObjectFilterInternal(objectTypeName);
        }

        /// <summary>
        /// Not used by BrowseSkeletonFilterProvider
        /// </summary>
        public void AddObjectFilter(string parentPath, string objectName, ExclusionState state, bool isPersistent)
        {
            // Only whole object types can be excluded here; all path, name and property filters
            // throw instead of being silently dropped.
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_AddObjectFilter_Path_node_evaluation_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Not used by BrowseSkeletonFilterProvider
        /// </summary>
        public void AddObjectNameFilter(string objectTypeName, string objectName, bool isPersistent)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_AddObjectNameFilter_Specific_object_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Unused by the BrowseSkeletonFilterProvider
        /// </summary>
        public void AddPropertyFilter(string objectTypeName, string propertyKeyName, bool isPersistent)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_AddPropertyFilter_Specific_property_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Unused by the BrowseSkeletonFilterProvider
        /// </summary>
        public void AddPropertyFilter(string propertyKeyName, bool isPersistent)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_AddPropertyFilter_Property_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Not used by BrowseSkeletonFilterProvider
        /// </summary>
        /// <exception cref="NotSupportedException">Always thrown.</exception>
        /// <param name="element">not used.</param>
        public void FromXElement(XElement element)
        {
            // This provider cannot be read from or written to XML even though it implements the
            // serialization interface.
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_FromXElement_Serialization_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Removes an object filter from the list of filters that can be excluded.
        /// </summary>
        /// <param name="objectTypeName">The object type to filter.</param>
        /// <exception cref="ArgumentNullException">
        /// Thrown whenever <paramref name="objectTypeName"/> is null or empty.
        /// </exception>
        public void RemoveObjectFilter(string objectTypeName)
        {
            // Removing a type makes objects of that type visible again in the browse tree.
            this.RemoveObjectFilterInternal(objectTypeName);
        }

        /// <summary>
        /// Not used by BrowseSkeletonFilterProvider
        /// </summary>
        public void RemoveObjectNameFilter(string objectTypeName, string objectName)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_RemoveObjectNameFilter_Specific_object_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Unused by the BrowseSkeletonFilterProvider
        /// </summary>
        public void RemovePropertyFilter(string objectTypeName, string propertyKeyName)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_RemovePropertyFilter_Specific_property_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Unused by the BrowseSkeletonFilterProvider
        /// </summary>
        public void RemovePropertyFilter(string propertyKeyName)
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_RemovePropertyFilter_Property_exclusion_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }

        /// <summary>
        /// Determines whether an object is valid based on current exclusion rules.
        /// </summary>
        /// <param name="object"><see cref="ICarbonObject"/> to validate.</param>
        /// <returns>
        /// <c>true</c> if the object qualifies and should be included; otherwise <c>false</c>.
        /// </returns>
        public virtual bool ShouldInclude(ICarbonObject @object)
        {            
            // A null object counts as included, so the caller gets true rather than an exception.
            return (@object == null || this.ShouldIncludeObject(@object.ObjectType));                        
        }

        /// <summary>
        /// Determines whether a property matching the given object type is valid based on current exclusion rules.
        /// </summary>
        /// <param name="object">The object.</param>
        /// <param name="property">The property to validate.</param>
        /// <returns>
        /// <c>true</c> if the object qualifies and should be included; otherwise <c>false</c>.
        /// </returns>
        public bool ShouldInclude(ICarbonObject @object, ICarbonProperty property)
        {
            // Always false, so properties never pass this filter whatever the type.
            return false;
        }
                
        /// <summary>
        /// Determines whether an object matching the given object type is valid based on current exclusion rules.
        /// </summary>
        /// <param name="objectTypeName">Type name of the object to validate.</param>
        /// <returns>
        /// <c>true</c> if the object type is not excluded; otherwise <c>false</c>.
        /// </returns>
        public virtual bool ShouldIncludeObject(string objectTypeName)
        {
            // Objects without a type name are never filtered out.
            if (string.IsNullOrWhiteSpace(objectTypeName))
            {
                return true;
            }

            // The match is done by the ObjectExclusions collection from the base store; the casing
            // rule comes from that collection.
            return !this.ObjectExclusions.Contains(objectTypeName);
        }

        /// <summary>
        /// Determines whether an object is valid based on current exclusion rules.
        /// </summary>
        /// <param name="objectTypeName">Type name of the object to validate.</param>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="parent">Parent or task assigned to the object.</param>
        /// <returns><c>true</c> if the object qualifies and should be included; otherwise <c>false</c>.</returns>
        public virtual bool ShouldIncludeObject(string objectTypeName, string objectName, ICarbonObject parent)
        {
            // Name and parent are ignored; the decision depends on the type name alone.
            return this.ShouldIncludeObject(objectTypeName);
        }

        /// <summary>
        /// Determines whether a property matching the given object type is valid based on current exclusion rules.
        /// </summary>
        /// <param name="object">The object.</param>
        /// <param name="propertyName">Name of the property to validate.</param>
        /// <returns>
        /// <c>true</c> if the property qualifies and should be included; otherwise <c>false</c>.
        /// </returns>
        public bool ShouldIncludeProperty(ICarbonObject @object, string propertyName)
        {
            // Always false, matching the property overload of ShouldInclude above.
            return false;
        }

        /// <summary>
        /// Not used by BrowseSkeletonFilterProvider
        /// </summary>
        /// <exception cref="NotSupportedException">Always thrown.</exception>
        public XElement ToXElement()
        {
            throw new NotSupportedException(StringResources.BrowseSkeletonFilterProvider_ToXElement_Serialization_is_not_supported_by_the_BrowseSkeletonFilterProvider_);
        }
    }
}
