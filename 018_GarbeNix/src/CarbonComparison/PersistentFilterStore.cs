/*
 * Keeps object, object-name, path and property filters for one compatibility group in an XML file
 * named after the group's GUID. The constructor fixes the file name, and Load fills the store from
 * that file if it exists. Every add and remove method changes the filters through the base class
 * and then calls Save, so the file is rewritten after each single change. Load should run before
 * the first change, because that change saves whatever the store holds to the same file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;

namespace CarbonComparison
{
    /// <summary>
    ///   Filter store that keeps its filters in an XML file for one compatibility group.
    /// </summary>
    internal class PersistentFilterStore : SerializableFilterStore
    {
        private string m_persistentFileName;

        public PersistentFilterStore(Guid compatibilityGroupId)
        {
            // string.Concat inserts no separator, so CoreStoragePath needs a trailing one; the
            // GUID is written in its default hyphenated form and then .xml is appended.
            PersistentFileName = string.Concat(CarbonProviderSetManager.CoreStoragePath, compatibilityGroupId, ".xml");
        }

        public IEnumerable<FilterEntry> FilterEntries
        {
            get
            {
                return RetrieveFilterEntries(true);
            }
        }

        public IEnumerable<PathFilterEntry> PathFilterEntries
        {
            get
            {
                return PathFilters.Values;
            }
        }

        internal string PersistentFileName
        {
            get
            {
                return m_persistentFileName;
            }
            set
            {
                m_persistentFileName = value;
            }
        }

        public void AddObjectFilter(string objectTypeName)
        {
            AddObjectFilterInternal(objectTypeName);
            // The change is applied in memory before saving, so if Save throws, the filter stays
            // added but is not written to the file.
            Save();
        }

        public void AddObjectNameFilter(string objectTypeName, string objectName)
        {
            AddObjectNameFilterInternal(objectTypeName, objectName);
            Save();
        }

        public void AddPathFilter(string parentPath, string objectName, ExclusionState state)
        {
            AddPathFilterInternal(parentPath, objectName, state);
            Save();
        }

        public void AddPropertyFilter(string objectTypeName, string propertyKeyName)
        {
            AddPropertyFilterInternal(objectTypeName, propertyKeyName);
            Save();
        }

        public void AddPropertyFilter(string propertyKeyName)
        {
            AddPropertyFilterInternal(propertyKeyName);
            Save();
        }

        public void Load()
        {
            // When no file exists yet, the store keeps its current filters and no error is raised.
            if (File.Exists(PersistentFileName))
            {
                this.LoadContentFrom(PersistentFileName);
            }
        }

        public void RemoveObjectFilter(string objectTypeName)
        {
            RemoveObjectFilterInternal(objectTypeName);
            Save();
        }

        public void RemoveObjectNameFilter(string objectTypeName, string objectName)
        {
            RemoveObjectNameFilterInternal(objectTypeName, objectName);
            Save();
        }

        public void RemovePropertyFilter(string objectTypeName, string propertyKeyName)
        {
            RemovePropertyFilterInternal(objectTypeName, propertyKeyName);
            Save();
        }

        public void RemovePropertyFilter(string propertyKeyName)
        {
            RemovePropertyFilterInternal(propertyKeyName);
            Save();
        }

        public void Save()
        {
            this.SaveContentTo(PersistentFileName);
        }
    }
}
