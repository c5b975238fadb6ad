/*
 * Holds two child-list containers. Tree<T> is an abstract ICollection whose List<T> is created on
 * the first Add, AddRange or Insert. Every member treats a null list as empty, so an empty tree
 * allocates nothing. Only GetEnumerator passes children through VisibilityFilter; AllChildren,
 * Count, Contains, the indexer and CopyTo see all of them. TreeNode<T> wraps a value, links each
 * child it creates back through Parent, and searches its subtree depth-first with Find.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace GarbeNix.Common.Collections.Generic
{
    public abstract class Tree<T> : ICollection<T>
    {
        private List<T> _children;

        private Func<IEnumerable<T>, IEnumerable<T>> _visibilityFilter;

        protected Tree()
        {
            // The default is an identity filter, so enumeration shows every child until
            // VisibilityFilter is replaced; it must stay non-null because GetEnumerator invokes
            // it.
            VisibilityFilter = e => e;
        }

        public IEnumerable<T> AllChildren()
        {
            return _children ?? Enumerable.Empty<T>();
        }

        public IEnumerator<T> GetEnumerator()
        {
            if (_children == null) return Enumerable.Empty<T>().GetEnumerator();

            // The filter runs on each enumeration, so a changed filter takes effect on the next
            // foreach.
            return VisibilityFilter(_children).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public virtual void Add(T item)
        {
            if (_children == null) _children = new List<T>();

            _children.Add(item);
        }

        public virtual void AddRange(IEnumerable<T> items)
        {
            if (_children == null) _children = new List<T>();

            _children.AddRange(items);
        }

        public virtual void Insert(int index, T item)
        {
            if (_children == null) _children = new List<T>();

            _children.Insert(index, item);
        }

        public void Clear()
        {
            if (_children != null) _children.Clear();
        }

        public bool Contains(T item)
        {
            return _children != null && _children.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            if (_children != null) _children.CopyTo(array, arrayIndex);
        }

        public bool Remove(T item)
        {
            return _children != null && _children.Remove(item);
        }

        public void RemoveAt(int index)
        {
            if (_children != null) _children.RemoveAt(index);
        }

        public int Count
        {
            get { return _children == null ? 0 : _children.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "This is how it should be")]
        public Func<IEnumerable<T>, IEnumerable<T>> VisibilityFilter
        {
            get { return _visibilityFilter; }
            set { _visibilityFilter = value; }
        }

        public T this[int index]
        {
            get
            {
                // Throws InvalidOperationException only if nothing was ever added; after Clear the
                // list exists, so List's ArgumentOutOfRangeException applies instead.
                if (_children == null) throw new InvalidOperationException();

                return _children[index];
            }
        }

        /// <summary>
        /// Reorders the stored list in place; does nothing before the first insertion.
        /// </summary>
        public void Sort(Comparison<T> comparison)
        {
            if (_children != null) _children.Sort(comparison);
        }
    }

    /// <summary>
    /// Children are created only through Add, which sets Parent; the Parent setter is protected, so
    /// outside code cannot re-link a node.
    /// </summary>
    public class TreeNode<T>: IEnumerable<TreeNode<T>> where T: IComparable
    {
        private List<TreeNode<T>> _children;
        private T _value;
        private TreeNode<T> _parent;

        public TreeNode(T value)
        {
            Value = value;
        }

        public TreeNode<T> Parent
        {
            get { return _parent; }
            protected set { _parent = value; }
        }

        public T Value
        {
            get { return _value; }
            set { _value = value; }
        }

        #region Find Methods
        public TreeNode<T> Find(T value)
        {
            // Pre-order depth-first search: with root 1, children 2 (which has child 4) and 3,
            // Find(4) visits 1, 2, 4 and stops. It uses Value.Equals, so a null Value throws
            // NullReferenceException.
            if (Value.Equals(value)) return this;

            if (_children == null) return null;

            foreach (TreeNode<T> item in _children)
            {
                TreeNode<T> found = item.Find(value);
                if (found != null) return found;
            }

            return null;
        }
        #endregion

        public TreeNode<T> this[int index]
        {
            get
            {
                if (_children != null) return _children[index];
                // Unlike Tree<T>, a node that never had children throws ArgumentException naming
                // index.
                throw new ArgumentException("Collection has no values.", "index");
            }
        }

        public IEnumerator<TreeNode<T>> GetEnumerator()
        {
            if (_children == null) return Enumerable.Empty<TreeNode<T>>().GetEnumerator();

            return _children.GetEnumerator();
        }

        /// <summary>
        /// Returning the new child lets callers chain further Adds to build deeper levels.
        /// </summary>
        public virtual TreeNode<T> Add(T item)
        {
            if (_children == null) _children = new List<TreeNode<T>>();

            TreeNode<T> child = new TreeNode<T>(item) {Parent = this};

            _children.Add(child);

            return child;
        }

        public void Clear()
        {
            if (_children != null) _children.Clear();
        }

        /// <summary>
        /// List.Contains and Remove compare nodes by reference, since TreeNode does not override
        /// Equals, not by Value.
        /// </summary>
        public bool Contains(TreeNode<T> item)
        {
            return _children != null && _children.Contains(item);
        }

        public void CopyTo(TreeNode<T>[] array, int arrayIndex)
        {
            if (_children != null) _children.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// A removed node keeps its Parent reference.
        /// </summary>
        public bool Remove(TreeNode<T> item)
        {
            return _children != null && _children.Remove(item);
        }

        public int Count
        {
            get { return _children == null ? 0 : _children.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
