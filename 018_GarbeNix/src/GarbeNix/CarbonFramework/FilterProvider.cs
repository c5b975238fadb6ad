/*
 * Holds exclusion rules for object types, object names, property names and object paths, and
 * answers whether a carbon object or one of its properties takes part in a comparison. Each Add or
 * Remove call updates the in-memory rule sets inherited from SerializableFilterStore through the
 * *Internal methods, and also updates backing stores. Adds go to one backing store: the
 * PersistentFilterStore loaded at construction, or the session-only CarbonFilterStore. The
 * constructor merges the loaded persistent store into the inherited sets. ShouldInclude checks the
 * rules first and then the last-chance delegates. FilterEntry and FilterObjectSet are small
 * holders for single entries and for per-type name sets.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GarbeNix.Common.Serialization;
using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
	/// <summary>
	/// Read-only after construction; ObjectName is null when the three-argument constructor is
	/// used.
	/// </summary>
	public class FilterEntry
	{
		private string _objectName;
		private string _objectTypeName;
		private string _propertyKeyName;

		public FilterEntry(string objectTypeName, string propertyKeyName, bool isPersistent)
			: this(objectTypeName, propertyKeyName, null, isPersistent)
		{ }

		public FilterEntry(string objectTypeName, string propertyKeyName, string objectName, bool isPersistent)
		{
			IsPersistent = isPersistent;
			PropertyKeyName = propertyKeyName;
			ObjectTypeName = objectTypeName;
			ObjectName = objectName;
		}

		public bool IsPersistent
		{
			get;
			private set;
		}

		public string ObjectName
		{
			get
			{
				return _objectName;
			}
			private set
			{
				_objectName = value;
			}
		}

		public string ObjectTypeName
		{
			get
			{
				return _objectTypeName;
			}
			private set
			{
				_objectTypeName = value;
			}
		}

		public string PropertyKeyName
		{
			get
			{
				return _propertyKeyName;
			}
			private set
			{
				_propertyKeyName = value;
			}
		}
	}

	public class FilterObjectSet
	{
		private HashSet<string> _objectNames;
		private HashSet<string> _propertyNames;

		public FilterObjectSet()
		{
			// Case-insensitive, so "Name" and "NAME" count as the same entry in both sets.
			PropertyNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
			ObjectNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
		}

		public bool IsEmpty
		{
			get
			{
				// True only when neither set has an entry.
				return PropertyNames.Count == 0 && ObjectNames.Count == 0;
			}
		}

		public HashSet<string> ObjectNames
		{
			get
			{
				return _objectNames;
			}
			private set
			{
				_objectNames = value;
			}
		}

		public HashSet<string> PropertyNames
		{
			get
			{
				return _propertyNames;
			}
			private set
			{
				_propertyNames = value;
			}
		}
	}

	#region FilterProvider

	/// <summary>
	/// Provides filtering options.
	/// </summary>
	public class FilterProvider : SerializableFilterStore, IFilterProvider, IXElementSerializable
	{
		/// <summary>
		/// Receives entries added with isPersistent false, and all added entries when no persistent
		/// store exists.
		/// </summary>
		private readonly CarbonFilterStore _sessionFilters;
		private Func<ICarbonObject, bool> _lastChanceObjectFilter;
		private Func<ICarbonObject, ICarbonProperty, bool> _lastChancePropertyFilter;
		/// <summary>
		/// Null when constructed with withPersistentFilters false; every use checks for null first.
		/// </summary>
		private PersistentFilterStore _persistentFilters;

		#region Constructors
		public FilterProvider(Guid compatibilityGroupId) : this(compatibilityGroupId, true)
		{ }

		public FilterProvider(Guid compatibilityGroupId, bool withPersistentFilters)
		{
			if(withPersistentFilters)
			{
				PersistentFilters = new PersistentFilterStore(compatibilityGroupId);
				// Loaded before Merge, so the stored rules are already in effect when the
				// constructor returns.
				PersistentFilters.Load();

				Merge(PersistentFilters);
			}

			_sessionFilters = new CarbonFilterStore();

			// The defaults accept everything, so results depend on the rules alone until these are
			// replaced. ShouldInclude calls them without a null check, so they must stay non-null.
			LastChanceObjectFilter = (c) => true;
			LastChancePropertyFilter = (o, p) => true;
		}
		#endregion

		#region Properties

		#region IEnumerable<FilterEntry>

		public IEnumerable<FilterEntry> FilterEntries
		{
			get
			{
				// Persistent entries come first, then session entries; duplicates are not removed.
				return PersistentFilterEntries.Concat(_sessionFilters.FilterEntries);
			}
		}

		public Func<ICarbonObject, bool> LastChanceObjectFilter
		{
			get
			{
				return _lastChanceObjectFilter;
			}
			set
			{
				_lastChanceObjectFilter = value;
			}
		}

		public Func<ICarbonObject, ICarbonProperty, bool> LastChancePropertyFilter
		{
			get
			{
				return _lastChancePropertyFilter;
			}
			set
			{
				_lastChancePropertyFilter = value;
			}
		}

		#endregion

		public IEnumerable<PathFilterEntry> PathFilterEntries
		{
			get
			{
				return PathFilters.Values;
			}
		}

		#region FilterStore

		internal PersistentFilterStore PersistentFilters
		{
			get
			{
				return (_persistentFilters);
			}
			private set
			{
				_persistentFilters = value;
			}
		}
		#endregion

		#endregion

		#region Private methods

		#region FilterStore

		/// <summary>
		/// The persistent filter entries.
		/// </summary>
		private IEnumerable<FilterEntry> PersistentFilterEntries
		{
			get
			{
				if(PersistentFilters == null)
				{
					return Enumerable.Empty<FilterEntry>();
				}

				return PersistentFilters.FilterEntries;
			}
		}

		#endregion

		#endregion

		#region Public methods

		#region FilterStore

		public void AddObjectFilter(string objectTypeName, bool isPersistent)
		{
			AddObjectFilterInternal(objectTypeName);

			// When persistence is requested but no persistent store exists, the entry falls back
			// to the session store and lasts only for this instance.
			if(isPersistent && (PersistentFilters != null))
			{
				PersistentFilters.AddObjectFilter(objectTypeName);
			}
			else
			{
				_sessionFilters.AddObjectFilter(objectTypeName);
			}
		}

		public void AddObjectFilter(string parentPath, string objectName, ExclusionState state, bool isPersistent)
		{
			AddPathFilterInternal(parentPath, objectName, state);

			if(isPersistent && (PersistentFilters != null))
			{
				PersistentFilters.AddPathFilter(parentPath, objectName, state);
			}
			else
			{
				_sessionFilters.AddPathFilter(parentPath, objectName, state);
			}
		}

		public void AddObjectNameFilter(string objectTypeName, string objectName, bool isPersistent)
		{
			AddObjectNameFilterInternal(objectTypeName, objectName);

			if(isPersistent && (PersistentFilters != null))
			{
				PersistentFilters.AddObjectNameFilter(objectTypeName, objectName);
			}
			else
			{
				_sessionFilters.AddObjectNameFilter(objectTypeName, objectName);
			}
		}

		public void AddPropertyFilter(string objectTypeName, string propertyKeyName, bool isPersistent)
		{
			AddPropertyFilterInternal(objectTypeName, propertyKeyName);

			if(isPersistent && (PersistentFilters != null))
			{
				PersistentFilters.AddPropertyFilter(objectTypeName, propertyKeyName);
			}
			else
			{
				_sessionFilters.AddPropertyFilter(objectTypeName, propertyKeyName);
			}
		}

		public void AddPropertyFilter(string propertyKeyName, bool isPersistent)
		{
			AddPropertyFilterInternal(propertyKeyName);

			if(isPersistent && (PersistentFilters != null))
			{
				PersistentFilters.AddPropertyFilter(propertyKeyName);
			}
			else
			{
				_sessionFilters.AddPropertyFilter(propertyKeyName);
			}
		}

		public void RemoveObjectFilter(string objectTypeName)
		{
			// Removal is applied to both stores, because the caller does not say where the filter
			// was added.
			RemoveObjectFilterInternal(objectTypeName);

			if(PersistentFilters != null)
			{
				PersistentFilters.RemoveObjectFilter(objectTypeName);
			}

			_sessionFilters.RemoveObjectFilter(objectTypeName);
		}

		public void RemoveObjectNameFilter(string objectTypeName, string objectName)
		{
			RemoveObjectNameFilterInternal(objectTypeName, objectName);

			if(PersistentFilters != null)
			{
				PersistentFilters.RemoveObjectNameFilter(objectTypeName, objectName);
			}

			_sessionFilters.RemoveObjectNameFilter(objectTypeName, objectName);
		}

		public void RemovePropertyFilter(string objectTypeName, string propertyKeyName)
		{
			RemovePropertyFilterInternal(objectTypeName, propertyKeyName);

			if(PersistentFilters != null)
			{
				PersistentFilters.RemovePropertyFilter(objectTypeName, propertyKeyName);
			}

			_sessionFilters.RemovePropertyFilter(objectTypeName, propertyKeyName);
		}

		public void RemovePropertyFilter(string propertyKeyName)
		{
			RemovePropertyFilterInternal(propertyKeyName);

			if(PersistentFilters != null)
			{
				PersistentFilters.RemovePropertyFilter(propertyKeyName);
			}

			_sessionFilters.RemovePropertyFilter(propertyKeyName);
		}
		#endregion

		#region IFilterProvider

		public bool ShouldInclude(ICarbonObject @object)
		{
			if(@object == null)
			{
				// A null object is treated as included.
				return true;
			}

			// The rule check runs first, and && means LastChanceObjectFilter is only called for
			// objects the rules keep.
			return ShouldIncludeObject(@object.ObjectType, @object.ObjectName, @object.Parent) && (LastChanceObjectFilter(@object));
		}

		public bool ShouldInclude(ICarbonObject @object, ICarbonProperty property)
		{
			if((@object == null) || (property == null))
			{
				return true;
			}

			return ShouldIncludeProperty(@object, property.PropertyKey) && (LastChancePropertyFilter(@object, property));
		}

		/// <summary>
		/// Returns whether an object type is not in the excluded object types list.
		/// </summary>
		/// <returns>
		/// Returns true if <paramref name="objectTypeName"/> is null, empty, whitespace, or is not in the excluded object types list.
		/// </returns>
		public bool ShouldIncludeObject(string objectTypeName)
		{
			if(string.IsNullOrWhiteSpace(objectTypeName))
			{
				return true;
			}

			return !ObjectExclusions.Contains(objectTypeName);
		}

		public bool ShouldIncludeObject(string objectTypeName, string objectName, ICarbonObject parent)
		{
			if(string.IsNullOrWhiteSpace(objectTypeName))
			{
				return true;
			}

			if(string.IsNullOrWhiteSpace(objectName))
			{
				return true;
			}

			// Quoted names are unwrapped and doubled quotes collapsed; example: "My""Tbl" (10
			// characters) becomes My"Tbl. A bare "" (length 2) is left as is.
			if((objectName.StartsWith("\"", StringComparison.Ordinal)) && (objectName.EndsWith("\"", StringComparison.Ordinal)) && (objectName.Length > 2))
			{
				objectName = objectName.Substring(1, (objectName.Length - (2))).Replace("\"\"", "\"");
			}

			// Checked again because unwrapping can leave only whitespace, e.g. " " in quotes
			// becomes a single space.
			if((string.IsNullOrWhiteSpace(objectTypeName)) || (string.IsNullOrWhiteSpace(objectName)))
			{
				return true;
			}

			if(!ShouldIncludeObject(objectTypeName))
			{
				return false;
			}

			FilterObjectSet objectFilters;
			// If the type has a per-type set, the answer comes from its names alone and path
			// filters are not consulted.
			if(ExclusionsByType.TryGetValue(objectTypeName, out objectFilters))
			{
				return (!objectFilters.ObjectNames.Contains(objectName));
			}

			PathFilterEntry filter;
			var parentPath = parent != null ? parent.GetObjectPath() : null;
			// The probe key carries Included, but the result comes from the stored entry's
			// ExclusionState.
			if(PathFilters.TryGetValue(new PathFilterEntry(parentPath, objectName, ExclusionState.Included), out filter))
			{
				return (filter.ExclusionState != ExclusionState.Excluded);
			}

			// Fallbacks, in order: the parent's alternate path, the parent's own path entry, then
			// the parent's name under the grandparent's alternate path. Parent-level entries keep
			// the child only when their state is exactly Included.
			if(parent != null)
			{
				// The base GetAlternatePath returns null, so unless a subclass overrides it, these
				// probes use a null path.
				var altPath = GetAlternatePath(parent);
				if(PathFilters.TryGetValue(new PathFilterEntry(altPath, objectName,ExclusionState.Included), out filter))
				{
					return (filter.ExclusionState != ExclusionState.Excluded);
				}

				if(PathFilters.TryGetValue(new PathFilterEntry(parent), out filter))
				{
					return (filter.ExclusionState == ExclusionState.Included);
				}

				if(parent.Parent != null)
				{
					altPath = GetAlternatePath(parent.Parent);
					if(PathFilters.TryGetValue(new PathFilterEntry(altPath, parent.ObjectName, ExclusionState.Included), out filter))
					{
						return (filter.ExclusionState == ExclusionState.Included);
					} 
				}
			}

			// No rule matched, so the object is included.
			return true;
		}

		public bool ShouldIncludeProperty(ICarbonObject @object, string propertyName)
		{
			if((@object == null) || (string.IsNullOrWhiteSpace(propertyName)))
			{
				return true;
			}

			// Excluding an object type also excludes every property of that type.
			if(!ShouldIncludeObject(@object.ObjectType))
			{
				return false;
			}

			// A property name excluded globally is dropped for every object type.
			if(PropertyExclusions.Contains(propertyName))
			{
				return false;
			}

			FilterObjectSet objectFilters;
			if(ExclusionsByType.TryGetValue(@object.ObjectType, out objectFilters))
			{
				return (!objectFilters.PropertyNames.Contains(propertyName));
			}

			PathFilterEntry filter;
			if(!PathFilters.TryGetValue(new PathFilterEntry(@object), out filter))
			{
				return true;
			}

			// An entry on the object's own path drops its properties when the state is Excluded or
			// IncludedForChild.
			return ((filter.ExclusionState != ExclusionState.Excluded) && (!(filter.ExclusionState == ExclusionState.IncludedForChild)));
		}

		#endregion

		#endregion

		/// <summary>
		/// Override point for an extra path to try in ShouldIncludeObject; the base returns null.
		/// </summary>
		protected virtual string GetAlternatePath(ICarbonObject @object)
		{
			return null;
		}
	}

	#endregion
}
