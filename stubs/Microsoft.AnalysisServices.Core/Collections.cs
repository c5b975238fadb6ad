// Stands in for the component collections of Analysis Services AMO (Microsoft.AnalysisServices.Core):
// the non-generic ModelComponentCollection that callers enumerate, count and hand on as an ICollection, and the
// typed base that the AMO collections derive from (Add, Insert, Remove, Find by ID, FindByName, typed indexers). Items are kept in memory
// and take the collection's owner as their parent.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.AnalysisServices
{
    public abstract class ModelComponentCollection : ICollection
    {
        internal readonly List<ModelComponent> Items = new List<ModelComponent>();

        protected ModelComponentCollection(ModelComponent parent)
        {
            Parent = parent;
        }

        /// <summary>The object that owns this collection.</summary>
        public ModelComponent Parent { get; internal set; }

        public int Count => Items.Count;

        public bool IsFixedSize => false;

        public bool IsReadOnly => false;

        public bool IsSynchronized => false;

        public object SyncRoot => Items;

        public void CopyTo(Array array, int index) => ((ICollection)Items).CopyTo(array, index);

        public IEnumerator GetEnumerator() => Items.GetEnumerator();

        public void Clear()
        {
            foreach (var item in Items)
            {
                if (ReferenceEquals(item.Parent, Parent))
                {
                    item.Parent = null;
                }
            }

            Items.Clear();
        }

        public void RemoveAt(int index)
        {
            var item = Items[index];
            Items.RemoveAt(index);
            if (ReferenceEquals(item.Parent, Parent))
            {
                item.Parent = null;
            }
        }

        internal void AddComponent(int index, ModelComponent item)
        {
            if (item == null)
            {
                throw new ArgumentNullException(nameof(item));
            }

            var key = item.CollectionKey;
            if (key != null && Items.Exists(x => string.Equals(x.CollectionKey, key, StringComparison.Ordinal)))
            {
                throw new InvalidOperationException("The collection already holds an item with the ID '" + key + "'.");
            }

            item.Parent = Parent;
            Items.Insert(index, item);
        }
    }

    public abstract class ModelComponentCollection<T> : ModelComponentCollection where T : ModelComponent
    {
        protected ModelComponentCollection(ModelComponent parent) : base(parent)
        {
        }

        public T this[int index] => (T)Items[index];

        /// <summary>The item with this ID; throws when there is none.</summary>
        public T this[string id] => Find(id) ?? throw new ArgumentException("No item has the ID '" + id + "'.", nameof(id));

        public T Add(T item)
        {
            AddComponent(Items.Count, item);
            return item;
        }

        public void Insert(int index, T item) => AddComponent(index, item);

        public void Remove(T item)
        {
            var index = Items.IndexOf(item);
            if (index >= 0)
            {
                RemoveAt(index);
            }
        }

        public bool Contains(T item) => Items.Contains(item);

        public bool Contains(string id) => Find(id) != null;

        public int IndexOf(T item) => Items.IndexOf(item);

        /// <summary>The item with this ID, or null.</summary>
        public T Find(string id) => (T)Items.Find(x => string.Equals(x.CollectionKey, id, StringComparison.Ordinal));

        /// <summary>The item with this name, or null.</summary>
        public T FindByName(string name) => (T)Items.Find(x => string.Equals(x.CollectionName, name, StringComparison.Ordinal));
    }
}
