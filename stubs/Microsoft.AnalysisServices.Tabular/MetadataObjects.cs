// Stands in for the base classes of the Analysis Services Tabular Object Model (Microsoft.AnalysisServices.Tabular):
// MetadataObject (parent link, object type), NamedMetadataObject and the typed collections that hold them in memory.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.AnalysisServices.Tabular
{
    public abstract class MetadataObject
    {
        /// <summary>Type names whose object type is named otherwise.</summary>
        private static readonly Dictionary<string, ObjectType> OtherNames = new Dictionary<string, ObjectType>
        {
            { "ModelRole", ObjectType.Role },
            { "ModelRoleMember", ObjectType.RoleMembership },
            { "NamedExpression", ObjectType.Expression },
        };

        /// <summary>The object that holds this one (set when it is added or assigned).</summary>
        public MetadataObject Parent { get; internal set; }

        /// <summary>The kind of object, taken from the nearest class in its hierarchy that names one.</summary>
        public ObjectType ObjectType
        {
            get
            {
                for (var type = GetType(); type != null && type != typeof(MetadataObject); type = type.BaseType)
                {
                    if (OtherNames.TryGetValue(type.Name, out var other))
                    {
                        return other;
                    }

                    if (Enum.TryParse(type.Name, out ObjectType named))
                    {
                        return named;
                    }
                }

                throw new InvalidOperationException(GetType().Name + " has no object type.");
            }
        }

        /// <summary>True once the object has been taken out of its collection.</summary>
        public bool IsRemoved { get; internal set; }

        internal virtual string CollectionKey => null;

        /// <summary>The nearest object of type T up the parent chain, or null.</summary>
        protected T FindAncestor<T>() where T : class
        {
            for (var current = Parent; current != null; current = current.Parent)
            {
                if (current is T found)
                {
                    return found;
                }
            }

            return null;
        }

        /// <summary>Makes this object the parent of an assigned child that has none yet.</summary>
        protected T Adopt<T>(T value)
        {
            if (value is MetadataObject child && child.Parent == null && !ReferenceEquals(child, this))
            {
                child.Parent = this;
            }

            return value;
        }
    }

    public abstract class NamedMetadataObject : MetadataObject
    {
        public string Name { get; set; }

        internal override string CollectionKey => Name;

        public override string ToString() => Name ?? base.ToString();
    }

    public abstract class MetadataObjectCollection<T> : ICollection<T> where T : MetadataObject
    {
        private readonly List<T> _items = new List<T>();

        protected MetadataObjectCollection(MetadataObject parent)
        {
            Parent = parent;
        }

        /// <summary>The object that owns this collection.</summary>
        public MetadataObject Parent { get; }

        public int Count => _items.Count;

        public bool IsReadOnly => false;

        public T this[int index] => _items[index];

        /// <summary>The object with this name; throws when there is none.</summary>
        public T this[string name] => Find(name) ?? throw new KeyNotFoundException("No object is named '" + name + "'.");

        public void Add(T item)
        {
            if (item == null)
            {
                throw new ArgumentNullException(nameof(item));
            }

            if (item.CollectionKey != null && Find(item.CollectionKey) != null)
            {
                throw new InvalidOperationException("The collection already holds an object named '" + item.CollectionKey + "'.");
            }

            item.Parent = Parent;
            item.IsRemoved = false;
            _items.Add(item);
        }

        public bool Remove(T item)
        {
            if (!_items.Remove(item))
            {
                return false;
            }

            item.Parent = null;
            item.IsRemoved = true;
            return true;
        }

        public void Clear()
        {
            foreach (var item in _items.ToArray())
            {
                Remove(item);
            }
        }

        public bool Contains(T item) => _items.Contains(item);

        public bool ContainsName(string name) => Find(name) != null;

        public int IndexOf(T item) => _items.IndexOf(item);

        /// <summary>The object with this name, or null.</summary>
        public T Find(string name) => _items.Find(x => string.Equals(x.CollectionKey, name, StringComparison.Ordinal));

        public void CopyTo(T[] array, int arrayIndex) => _items.CopyTo(array, arrayIndex);

        public IEnumerator<T> GetEnumerator() => _items.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
