namespace CarbonComparison
{
    using System.Collections.Generic;
    using GarbeNix.CarbonFramework;

    /// <summary>Filter Store</summary>
    /// <description>
    /// The Filter Store strips away basic type features for a more optimised filter that is
    /// dedicated to filtering concerns.
    /// </description>
    internal class CarbonFilterStore : SerializableFilterStore
    {
        #region Public Properties

        /// <summary>
        /// Gets an collection of all global  <see cref="FilterEntry"/> are contained within this store.
        /// </summary>
        /// <value>
        /// The collection of<see cref="FilterEntry"/> are contained within this store.
        /// </value>
        public IEnumerable<FilterEntry> FilterEntries
        {
            get
            {
                // The entries are rebuilt on every read of the property, so a caller that
                // enumerates it more than once pays that cost each time.
                return this.RetrieveFilterEntries(false);
            }
        }

        /// <summary>
        /// Gets an collection of the concrete  <see cref="PathFilterEntry"/> are contained within this store.
        /// </summary>
        /// <value>
        /// The collection of<see cref="PathFilterEntry"/> are contained within this store.
        /// </value>
        public IEnumerable<PathFilterEntry> PathFilterEntries
        {
            get
            {
                // This returns the live value collection of the store, so it reflects later
                // additions and removals, and changing the store while enumerating it will fail.
                return this.PathFilters.Values;
            }
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Adds the object filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        public void AddObjectFilter(string objectTypeName)
        {
            // The public members of this type only forward to the protected Internal methods of
            // the base store, which keep the checks and the storage.
            this.AddObjectFilterInternal(objectTypeName);
        }

        /// <summary>
        /// Adds the object name filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        /// <param name="objectName">Name of the object.</param>
        public void AddObjectNameFilter(string objectTypeName, string objectName)
        {
            this.AddObjectNameFilterInternal(objectTypeName, objectName);
        }

        /// <summary>
        /// Add a Path Filter
        /// </summary>
        /// <param name="parentPath">The path of the object</param>
        /// <param name="objectName">The name of the filtered object</param>
        /// <param name="state">The filter state</param>
        /// <exception cref="InaccessibleObjectException">If the object name is <see cref="InaccessibleObjectException.InaccessibleObjectName"/></exception>
        /// <example>
        /// The following example shows how to use the <b>AddPathFilter</b> function in all its glory.
        /// <code>
        /// FilterStore store = new FilterStore();
        /// store.AddPathFilter("path", "objectname", ExclusionState.Include);
        /// </code>
        /// </example>
        public void AddPathFilter(string parentPath, string objectName, ExclusionState state)
        {
            // The documentation says an InaccessibleObjectException is raised from the Internal
            // method when the object name is the inaccessible marker.
            this.AddPathFilterInternal(parentPath, objectName, state);
        }

        /// <summary>
        /// Adds the property filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        /// <param name="propertyKeyName">Name of the property key.</param>
        public void AddPropertyFilter(string objectTypeName, string propertyKeyName)
        {
            // With a type name the exclusion applies only to that type; the overload without one
            // adds a global property exclusion.
            this.AddPropertyFilterInternal(objectTypeName, propertyKeyName);
        }

        /// <summary>
        /// Adds the property filter.
        /// </summary>
        /// <param name="propertyKeyName">Name of the property key.</param>
        public void AddPropertyFilter(string propertyKeyName)
        {
            this.AddPropertyFilterInternal(propertyKeyName);
        }

        /// <summary>
        /// Removes the object filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        public void RemoveObjectFilter(string objectTypeName)
        {
            this.RemoveObjectFilterInternal(objectTypeName);
        }

        /// <summary>
        /// Removes the object name filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        /// <param name="objectName">Name of the object.</param>
        public void RemoveObjectNameFilter(string objectTypeName, string objectName)
        {
            this.RemoveObjectNameFilterInternal(objectTypeName, objectName);
        }

        /// <summary>
        /// Removes the property filter.
        /// </summary>
        /// <param name="objectTypeName">Name of the object type.</param>
        /// <param name="propertyKeyName">Name of the property key.</param>
        public void RemovePropertyFilter(string objectTypeName, string propertyKeyName)
        {
            this.RemovePropertyFilterInternal(objectTypeName, propertyKeyName);
        }

        /// <summary>
        /// Removes the property filter.
        /// </summary>
        /// <param name="propertyKeyName">Name of the property key.</param>
        public void RemovePropertyFilter(string propertyKeyName)
        {
            this.RemovePropertyFilterInternal(propertyKeyName);
        }

        #endregion
    }
}
