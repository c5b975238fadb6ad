/*
 * Keeps exclusion filters in four collections and flattens three of them into FilterEntry records.
 * The collections are object types excluded outright, property names excluded for every type,
 * per-type sets of excluded property and object names, and filters keyed by parent path and object
 * name. The protected Add and Remove methods are the only writers and reject null names. Merge
 * feeds another store's contents through those same Add methods. RetrieveFilterEntries walks every
 * collection except the path filters, which reach callers only through the PathFilters property.
 */
using GarbeNix.Common.Helper;
using System;
using System.Collections;
using System.Collections.Generic;

namespace GarbeNix.CarbonFramework
{
    public abstract class FilterStore
    {
        /// <summary>
        /// Property names excluded whatever their object type; the comparer makes "Name" and "name"
        /// one entry.
        /// </summary>
        private HashSet<string> _propertyExclusions =
            new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Object type names excluded outright, compared without regard to case.
        /// </summary>
        private HashSet<string> _objectExclusions =
            new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        protected internal FilterStore()
        {
            // Type names are looked up without regard to case, so "Table" and "table" share one
            // FilterObjectSet.
            ExclusionsByType = new Dictionary<string, FilterObjectSet>(StringComparer.OrdinalIgnoreCase);
            // Each entry is stored as both key and value, so what counts as a duplicate depends on
            // PathFilterEntry's own equality.
            PathFilters = new Dictionary<PathFilterEntry, PathFilterEntry>();
        }

        protected Dictionary<string, FilterObjectSet> ExclusionsByType { get; private set; }

        protected HashSet<string> ObjectExclusions
        {
            get { return this._objectExclusions; }
            private set { this._objectExclusions = value; }
        }

        protected Dictionary<PathFilterEntry, PathFilterEntry> PathFilters { get; private set; }

        protected HashSet<string> PropertyExclusions
        {
            get { return this._propertyExclusions; }
            private set { this._propertyExclusions = value; }
        }

        protected void AddObjectFilterInternal([System.ComponentModel.Localizable(false)] string objectTypeName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            // Adding a name already present, in any casing, leaves the set unchanged.
            ObjectExclusions.Add(objectTypeName);
        }

        protected void AddObjectNameFilterInternal(string objectTypeName, string objectName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            if (objectName == null)
            {
                throw new ArgumentNullException("objectName");
            }

            // The type's set is created on first use, so the first name filed under a type also
            // registers the type.
            FilterObjectSet filterSet = CreateOrRetrieveFilterObjectSet(objectTypeName);
            filterSet.ObjectNames.Add(objectName);
        }

        protected void AddPathFilterInternal(string parentPath, string objectName, ExclusionState state)
        {
            // An empty objectName is rejected with ArgumentNullException too; parentPath is passed
            // on unchecked and may be null.
            if (String.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            PathFilterEntry filter = new PathFilterEntry(parentPath, objectName, state);
            // The indexer is used instead of Add, so an entry equal to an existing one replaces it
            // instead of throwing.
            PathFilters[filter] = filter;
        }

        protected void AddPropertyFilterInternal(string objectTypeName, string propertyKeyName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            if (propertyKeyName == null)
            {
                throw new ArgumentNullException("propertyKeyName");
            }

            FilterObjectSet filterSet = CreateOrRetrieveFilterObjectSet(objectTypeName);
            filterSet.PropertyNames.Add(propertyKeyName);
        }

        protected void AddPropertyFilterInternal(string propertyKeyName)
        {
            if (propertyKeyName == null)
            {
                throw new ArgumentNullException("propertyKeyName");
            }

            PropertyExclusions.Add(propertyKeyName);
        }

        /// <summary>
        /// Returns the type's existing set or registers a new empty one; it never returns null.
        /// </summary>
        protected FilterObjectSet CreateOrRetrieveFilterObjectSet(string objectTypeName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            FilterObjectSet filterSet = RetrieveFilterObjectSet(objectTypeName);
            if (filterSet != null)
            {
                return filterSet;
            }

            filterSet = new FilterObjectSet();
            // Add cannot hit a duplicate key here, because the lookup just above missed for this
            // name under the same comparer.
            ExclusionsByType.Add(objectTypeName, filterSet);
            return filterSet;
        }

        /// <summary>
        /// Merge copies the other store's filters into this one through the Add methods, so the
        /// other store is left unchanged and names already present collapse into one entry.
        /// </summary>
        protected void Merge(FilterStore store)
        {
            if (store == null)
            {
                throw new ArgumentNullException("store");
            }

            // add object exclusions
            store.ObjectExclusions.Each(AddObjectFilterInternal);

            // add property exclusions
            store.PropertyExclusions.Each(AddPropertyFilterInternal);

            // add type specified exclusions
            foreach (var pair in store.ExclusionsByType)
            {
                string typeName = pair.Key;
                foreach (string propertyKeyName in pair.Value.PropertyNames)
                {
                    AddPropertyFilterInternal(typeName, propertyKeyName);
                }

                foreach (string objectName in pair.Value.ObjectNames)
                {
                    AddObjectNameFilterInternal(typeName, objectName);
                }
            }

            // add path filters
            foreach (var item in store.PathFilters.Values)
            {
                AddPathFilterInternal(item.ObjectParentPath, item.ObjectName, item.ExclusionState);
            }
        }

        protected void RemoveObjectFilterInternal(string objectTypeName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            // Matches without regard to case; removing a name that is not present does nothing.
            ObjectExclusions.RemoveWhere(x => string.Equals(x, objectTypeName, StringComparison.OrdinalIgnoreCase));
        }

        protected void RemoveObjectNameFilterInternal(string objectTypeName, string objectName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            if (objectName == null)
            {
                throw new ArgumentNullException("objectName");
            }

            FilterObjectSet filterSet = RetrieveFilterObjectSet(objectTypeName);
            if (filterSet != null)
            {
                filterSet.ObjectNames.RemoveWhere(x => string.Equals(x, objectName, StringComparison.OrdinalIgnoreCase));
                // Once the type's set reports empty, the type key is dropped, so a later add for
                // that type starts again from a new set.
                if (filterSet.IsEmpty)
                {
                    ExclusionsByType.Remove(objectTypeName);
                }
            }
        }

        protected void RemovePropertyFilterInternal(string objectTypeName, string propertyKeyName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            if (propertyKeyName == null)
            {
                throw new ArgumentNullException("propertyKeyName");
            }

            FilterObjectSet filterSet = RetrieveFilterObjectSet(objectTypeName);
            if (filterSet != null)
            {
                filterSet.PropertyNames.RemoveWhere(x => string.Equals(x, propertyKeyName, StringComparison.OrdinalIgnoreCase));
                if (filterSet.IsEmpty)
                {
                    ExclusionsByType.Remove(objectTypeName);
                }
            }
        }

        protected void RemovePropertyFilterInternal(string propertyKeyName)
        {
            if (propertyKeyName == null)
            {
                throw new ArgumentNullException("propertyKeyName");
            }

            PropertyExclusions.RemoveWhere(x => string.Equals(x, propertyKeyName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// A lazy iterator that yields object exclusions, then each type's property names and
        /// object names, then global properties. Changing these collections while a caller is still
        /// enumerating makes the enumerator throw.
        /// </summary>
        protected IEnumerable<FilterEntry> RetrieveFilterEntries(bool isPersistent)
        {
            // add in object exclusions
            foreach (var item in ObjectExclusions)
            {
                // An object-type exclusion carries only the type name; the property and object
                // slots are null.
                yield return new FilterEntry(item, null, null, isPersistent);
            }

            // add in typed exclusions
            foreach (var pair in ExclusionsByType)
            {
                foreach (var item in pair.Value.PropertyNames)
                {
                    yield return new FilterEntry(pair.Key, item, null, isPersistent);
                }

                foreach(var item in pair.Value.ObjectNames)
                {
                    yield return new FilterEntry(pair.Key, null, item, isPersistent);
                }
            }

            // add in property exclusions
            foreach (var item in PropertyExclusions)
            {
                // A global property exclusion has a null type, so it matches no single type.
                yield return new FilterEntry(null, item, null, isPersistent);
            }
        }

        /// <summary>
        /// Returns null for an unknown type instead of creating one; the Remove methods rely on
        /// this to do nothing.
        /// </summary>
        protected FilterObjectSet RetrieveFilterObjectSet(string objectTypeName)
        {
            if (objectTypeName == null)
            {
                throw new ArgumentNullException("objectTypeName");
            }

            FilterObjectSet filterSet;
            if (ExclusionsByType.TryGetValue(objectTypeName, out filterSet))
            {
                return filterSet;
            }

            return null;
        }
    }
}
