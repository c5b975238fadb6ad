namespace GarbeNix.UI.TreeView.Managed
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;

    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.Common.Events;
    using static GarbeNix.Common.Helper.EventHandlerExtensions;

    /// <summary>
    /// Model tree node collection
    /// </summary>
    public class ManagedTreeNodeCollection : IManagedTreeNodeContainer, IEnumerable<ManagedTreeNode>, IEnumerable
    {
        /// <summary>
        ///   The _current flat count.
        /// </summary>
        private int _currentFlatCount;

        /// <summary>
        ///   The _current item count.
        /// </summary>
        private int _currentItemCount;

        /// <summary>
        ///   The _int list.
        /// </summary>
        private readonly List<int> _intList = new List<int>();

        /// <summary>
        ///   The _items.
        /// </summary>
        private readonly List<ManagedTreeNode> _items = new List<ManagedTreeNode>();

        /// <summary>
        ///   The _flat list.
        /// </summary>
        private List<ManagedTreeNode> _flatList = new List<ManagedTreeNode>();

        /// <summary>
        ///   The _modified.
        /// </summary>
        private bool _modified = true;

        /// <summary>
        ///   Initializes a new instance of the <see cref="ManagedTreeNodeCollection" /> class.
        /// </summary>
        /// <param name="associatedListBox">
        ///   The associated list box.
        /// </param>
        public ManagedTreeNodeCollection(ManagedTreeView associatedListBox)
        {
            AssociatedTreeView = associatedListBox;
        }

        /// <summary>
        /// CollectionModified event handler
        /// </summary>
        public event EventHandler<EventArgs> CollectionModified;

        /// <summary>
        ///   Gets AssociatedTreeView.
        /// </summary>
        public ManagedTreeView AssociatedTreeView { get; private set; }

        /// <summary>
        ///   Gets or sets IndentChars.
        /// </summary>
        public int IndentChars { get; set; }

        /// <summary>
        ///   Gets MaxTextWidth.
        /// </summary>
        public int MaxTextWidth { get; private set; }

        /// <summary>
        ///   Gets VisibleCount.
        /// </summary>
        internal int VisibleCount
        {
            get
            {
                // The rebuild is lazy and runs only on the first read after a change. Reading this
                // property refreshes the flat list, indices, levels and MaxTextWidth.
                if (_modified)
                {
                    _currentItemCount = 0;
                    MaxTextWidth = 0;

                    Recursor<ManagedTreeNode> recursor = new Recursor<ManagedTreeNode>();
                    recursor.PreRecurseItem += ItemRecursorPreRecurseItem;

                    // Now determine the visible count of each node.
                    foreach (ManagedTreeNode node in _items)
                    {
                        // The first pass only counts visible nodes, so Flatten can presize
                        // _flatList to that capacity.
                        recursor.RecurseWithTopLevelEvents(node);
                    }

                    Flatten();

                    _modified = false;
                    // The event is raised after _modified is cleared, so a handler that reads
                    // VisibleCount gets the cached count and does not start another rebuild.
                    CollectionModified.Raise(this, EventArgs.Empty);
                }

                return _currentItemCount;
            }
        }

        /// <summary>
        /// The this.
        /// </summary>
        /// <param name="index">
        /// The index.
        /// </param>
        /// <returns>
        /// The <see cref="ManagedTreeNode"/>.
        /// </returns>
        public ManagedTreeNode this[int index]
        {
            get
            {
                // This indexes the flattened visible nodes, not the top-level _items. It is only
                // current after VisibleCount has been read since the last change.
                return _flatList[index];
            }

            set
            {
                if (value != null)
                {
                    // The node is placed into the flat list, which the next rebuild replaces. A
                    // top-level node is also replaced in _items, and a child node in its parent,
                    // so it outlasts that rebuild.
                    ManagedTreeNode oldNode = _flatList[index];
                    int itemIndex = _items.IndexOf(oldNode);
                    if (itemIndex >= 0)
                    {
                        _items[itemIndex] = value;
                    }
                    else if (oldNode.Parent != null)
                    {
                        oldNode.Parent.Insert(oldNode.Index, value);
                        oldNode.Parent.Remove(oldNode);
                    }

                    _flatList[index] = value;
                    value.AssociatedCollection = this;
                    Modified();
                }
            }
        }

        /// <summary>
        ///   The add.
        /// </summary>
        /// <param name="node">
        ///   The node.
        /// </param>
        /// <returns>
        ///   The <see cref="ManagedTreeNode" />.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// </exception>
        public ManagedTreeNode Add(ManagedTreeNode node)
        {
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            _items.Add(node);
            node.AssociatedCollection = this;

            Modified();

            return node;
        }

        /// <summary>
        ///   The add range.
        /// </summary>
        /// <param name="addableNodes">
        ///   The addable nodes.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// </exception>
        public void AddRange(IEnumerable<ManagedTreeNode> addableNodes)
        {
            if (addableNodes == null)
            {
                throw new ArgumentNullException("addableNodes");
            }

            foreach (ManagedTreeNode managedTreeNode in addableNodes)
            {
                _items.Add(managedTreeNode);
                managedTreeNode.AssociatedCollection = this;
            }

            Modified();
        }

        /// <summary>
        ///   The clear.
        /// </summary>
        public void Clear()
        {
            _items.Clear();
            Modified();
        }

        /// <summary>
        /// The contains.
        /// </summary>
        /// <param name="item">
        /// The item.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool Contains(ManagedTreeNode item)
        {
            return _items.Contains(item);
        }

        /// <summary>
        /// The copy to.
        /// </summary>
        /// <param name="array">
        /// The array.
        /// </param>
        /// <param name="arrayIndex">
        /// The array index.
        /// </param>
        public void CopyTo(ManagedTreeNode[] array, int arrayIndex)
        {
            _items.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// The get enumerator.
        /// </summary>
        /// <returns>
        /// The <see cref="IEnumerator"/>.
        /// </returns>
        public IEnumerator<ManagedTreeNode> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        /// <summary>
        ///   The get enumerator.
        /// </summary>
        /// <returns>
        ///   The <see cref="IEnumerator" />.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        /// <summary>
        ///   The insert.
        /// </summary>
        /// <param name="index">
        ///   The index.
        /// </param>
        /// <param name="node">
        ///   The node.
        /// </param>
        /// <returns>
        ///   The <see cref="ManagedTreeNode" />.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// </exception>
        public ManagedTreeNode Insert(int index, ManagedTreeNode node)
        {
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            _items.Insert(index, node);

            node.AssociatedCollection = this;

            Modified();

            return node;
        }

        /// <summary>
        /// The remove.
        /// </summary>
        /// <param name="item">
        /// The item.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool Remove(ManagedTreeNode item)
        {
            // The dirty flag is set even when the item is not found, which forces a rebuild
            // anyway.
            Modified();

            return _items.Remove(item);
        }

        /// <summary>
        /// The remove at.
        /// </summary>
        /// <param name="index">
        /// The index.
        /// </param>
        public void RemoveAt(int index)
        {
            _items.RemoveAt(index);
            Modified();
        }

        /// <summary>
        ///   Sets a flag to indicate that this collection needs to be recalculated.
        /// </summary>
        internal void Modified()
        {
            _modified = true;
        }

        /// <summary>
        ///   Flatten all visible items into the a list accessed via an indexer. Also, sets the node's indices for fast access.
        ///   Updates the member variables.
        ///   PreRecurseItems cannot be used - Each node has to have it's Index set in _flatList[index] as it is rendered to the
        ///   screen for both the expanded and not expanded case.
        /// </summary>
        private void Flatten()
        {
            _flatList = new List<ManagedTreeNode>(_currentItemCount);

            // Only slot 0 is zeroed here. Deeper sibling counters are zeroed as each parent is
            // visited, in ResetCount(e.Level + 1).
            ResetCount(0);
            _currentFlatCount = 0;

            // Create a new recursor to perform the flatten.
            Recursor<ManagedTreeNode> recursor = new Recursor<ManagedTreeNode>();

            // Add methods to process items during the recursion.
            recursor.PreRecurseItem += FlattenRecursorPreRecurseItem;

            // Flatten to _flatList
            foreach (ManagedTreeNode managedTreeNode in _items)
            {
                recursor.RecurseWithTopLevelEvents(managedTreeNode);
            }
        }

        /// <summary>
        ///   The flatten recursor pre recurse item.
        /// </summary>
        /// <param name="sender">
        ///   The sender.
        /// </param>
        /// <param name="e">
        ///   The e.
        /// </param>
        private void FlattenRecursorPreRecurseItem(object sender, PreRecurseEventArgs<ManagedTreeNode> e)
        {
            ManagedTreeNode node = e.Item;
            // Width is counted in characters, not pixels. For example, "abc" at level 2 with
            // IndentChars 4 measures 3 + 8 = 11.
            int maxTextSize = node.Text.Length + (e.Level * IndentChars);

            if (maxTextSize > MaxTextWidth)
            {
                MaxTextWidth = maxTextSize;
            }

            // The cast to byte wraps at depths above 255.
            node.Level = (byte)e.Level;

            // Zeroing the next level's counter before any child is visited makes each child's
            // Index count from 0 within its own parent.
            ResetCount(e.Level + 1);

            int nodeIndex = _intList[e.Level];
            node.SetIndex(nodeIndex);

            _intList[e.Level] = nodeIndex + 1;
            node.SetFlatIndex(_currentFlatCount);
            _currentFlatCount++;

            _flatList.Add(node);

            // Nodes with grandchildren are left to the recursor, which then visits their children
            // as ordinary items. Leaf-only parents are expanded inline below to avoid recursing
            // into them.
            if (node.HasGrandchildren)
            {
                // If in not expanded state, then skip children
                e.SkipChildren = !node.IsExpanded;
                return;
            }

            if (node.IsExpanded)
            {
                // Children handled here never pass through this handler, so their Level, Index,
                // FlatIndex and width must be set in this loop.
                byte childLevel = (byte)(node.Level + 1);

                foreach (ManagedTreeNode childNode in node)
                {
                    maxTextSize = childNode.Text.Length + (childLevel * IndentChars);

                    if (maxTextSize > MaxTextWidth)
                    {
                        MaxTextWidth = maxTextSize;
                    }

                    childNode.Level = childLevel;
                    nodeIndex = _intList[childLevel];
                    childNode.SetIndex(nodeIndex);

                    _intList[childLevel] = nodeIndex + 1;
                    childNode.SetFlatIndex(_currentFlatCount);
                    _currentFlatCount++;
                }

                // AddRange enumerates the node's children in the same order as the loop above, so
                // each child's FlatIndex matches its position in _flatList.
                _flatList.AddRange(node);
            }

            // The children are already handled, or there are none, so the recursor must not visit
            // them again.
            e.SkipChildren = true;
        }

        /// <summary>
        ///   The item recursor pre recurse item.
        /// </summary>
        /// <param name="sender">
        ///   The sender.
        /// </param>
        /// <param name="e">
        ///   The e.
        /// </param>
        private void ItemRecursorPreRecurseItem(object sender, PreRecurseEventArgs<ManagedTreeNode> e)
        {
            ManagedTreeNode node = e.Item;

            if (node.IsExpanded)
            {
                // An expanded node adds its direct children. Deeper levels are added as the
                // recursor reaches each expanded child. A collapsed node skips its whole subtree.
                _currentItemCount += node.Count;
            }
            else
            {
                e.SkipChildren = true;
            }

            // Increment 1 for root node.
            if (node.Parent == null)
            {
                // Top-level nodes are never counted as anyone's child, so each one adds itself
                // here.
                _currentItemCount++;
            }
        }

        /// <summary>
        ///   The reset count.
        /// </summary>
        /// <param name="level">
        ///   The level.
        /// </param>
        private void ResetCount(int level)
        {
            int reverseIndex = _intList.Count;

            // The counter list grows so that the given level is a valid slot. For example, with
            // Count 1 and level 3, three zeros are added.
            while (reverseIndex <= level)
            {
                reverseIndex++;
                _intList.Add(0);
            }

            _intList[level] = 0;
        }
    }
}
