namespace GarbeNix.UI.TreeView.Managed
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;

    /// <summary>
    ///   Model tree node
    /// </summary>
    public class ManagedTreeNode : IManagedTreeNodeContainer, IEnumerable<ManagedTreeNode>, IEnumerable
    {
        /// <summary>
        /// The state byte packs four flags: expanded 0x01, selected 0x04, hovered 0x08,
        /// has-grandchildren 0x10. Each clear constant must equal the complement of its set
        /// constant (254 = ~0x01, 251 = ~0x04), or clearing one flag would also wipe the others.
        /// </summary>
        private const byte StateNotExpanded = 254;
        private const byte StateExpanded = 0x1;
        /// <summary>
        /// 0xEF clears only bit 0x10, so clearing HasGrandchildren leaves the expanded, selected
        /// and hovered bits untouched.
        /// </summary>
        private const byte StateDoesNotHaveGrandChildren = 0xEF;
        private const byte StateHasGrandChildren = 0x10;
        private const byte StateHovered = 0x8;
        private const byte StateNotHovered = 0xF7;
        private const byte StateNotSelected = 251;
        private const byte StateSelected = 0x4;

        /// <summary>
        /// This is set by the first add of any kind, so only the first child added marks the parent
        /// as having grandchildren. Later adds skip the parent update.
        /// </summary>
        private bool _grandChildrenInitialised;
        private List<ManagedTreeNode> _items;
        private ManagedTreeNode _pairedNode;
        private byte _state;

        /// <summary>
        ///   Initializes a new instance of the <see cref="T:ManagedTreeNode" /> class.
        /// </summary>
        public ManagedTreeNode()
        {
            Text = string.Empty;
            Parent = null;
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="T:ManagedTreeNode" /> class.
        /// </summary>
        /// <param name="text">
        ///   The text.
        /// </param>
        public ManagedTreeNode(string text)
        {
            Text = text;
            Parent = null;
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="T:ManagedTreeNode" /> class.
        /// </summary>
        /// <param name="text">
        ///   The text.
        /// </param>
        /// <param name="parent">
        ///   The parent.
        /// </param>
        public ManagedTreeNode(string text, ManagedTreeNode parent)
        {
            Text = text;
            Parent = parent;
        }

        /// <summary>
        ///   Gets or sets AssociatedCollection.
        /// </summary>
        public ManagedTreeNodeCollection AssociatedCollection { get; set; }

        /// <summary>
        ///   Gets Count.
        /// </summary>
        public int Count
        {
            get
            {
                if (_items == null)
                {
                    return 0;
                }

                return _items.Count;
            }
        }

        /// <summary>
        ///   Gets FirstChild.
        /// </summary>
        public ManagedTreeNode FirstChild
        {
            get
            {
                if (_items != null && _items.Count > 0)
                {
                    return _items[0];
                }

                return null;
            }
        }

        /// <summary>
        ///   Gets FlatIndex.
        /// </summary>
        public int FlatIndex { get; private set; }

        /// <summary>
        ///   Gets or sets a value indicating whether HasGrandchildren.
        /// </summary>
        public bool HasGrandchildren
        {
            get
            {
                // HasGrandchildren is a stored flag, not computed from the children, so it can go
                // stale after Clear or Remove.
                return (_state & StateHasGrandChildren) > 0;
            }

            set
            {
                if (value)
                {
                    _state |= StateHasGrandChildren;
                }
                else
                {
                    _state &= StateDoesNotHaveGrandChildren;
                }
            }
        }

        /// <summary>
        ///   Gets or sets a value indicating whether Hovered.
        /// </summary>
        public bool Hovered
        {
            get
            {
                return (_state & StateHovered) > 0;
            }

            set
            {
                if (value)
                {
                    _state |= StateHovered;
                }
                else
                {
                    _state &= StateNotHovered;
                }
            }
        }

        /// <summary>
        ///   Gets Index.
        /// </summary>
        public int Index { get; private set; }

        /// <summary>
        ///   Gets or sets a value indicating whether IsExpanded.
        /// </summary>
        public bool IsExpanded
        {
            get
            {
                return (_state & StateExpanded) > 0;
            }

            set
            {
                if (value)
                {
                    _state |= StateExpanded;
                }
                else
                {
                    // The AND with 254 clears bit 0x01 only. For example a state of 0x0D
                    // (expanded, selected, hovered) becomes 0x0C.
                    _state &= StateNotExpanded;
                }
            }
        }

        /// <summary>
        ///   Gets LastChild.
        /// </summary>
        public ManagedTreeNode LastChild
        {
            get
            {
                if (_items != null)
                {
                    int index = _items.Count;

                    if (index > 0)
                    {
                        return _items[index - 1];
                    }
                }

                return null;
            }
        }

        /// <summary>
        ///   Gets or sets Level.
        /// </summary>
        public byte Level { get; set; }

        /// <summary>
        ///   Gets NextSibling.
        /// </summary>
        public ManagedTreeNode NextSibling
        {
            get
            {
                // Index is the position among siblings, written by the collection's Flatten. It is
                // only current after the last flatten, so sibling lookups can be stale until
                // VisibleCount is read again.
                int index = Index;

                // Root node
                if (index == -1)
                {
                    return null;
                }

                // Top-level nodes have no Parent but are still given an index of 0 or more by
                // Flatten. Their siblings are the top-level nodes of the collection.
                if (Parent == null)
                {
                    return AssociatedCollection == null ? null : AssociatedCollection.ElementAtOrDefault(index + 1);
                }

                if (Parent.Count > index + 1)
                {
                    return Parent[index + 1];
                }

                return null;
            }
        }

        /// <summary>
        ///   Gets or sets PairedNode.
        /// </summary>
        public ManagedTreeNode PairedNode
        {
            get
            {
                return _pairedNode;
            }

            set
            {
                // A null value is ignored, so the pairing can never be cleared through this
                // setter. Assigning A.PairedNode = B also sets B.PairedNode = A. A node that B was
                // paired with before keeps its link to B.
                if (value != null)
                {
                    _pairedNode = value;
                    _pairedNode._pairedNode = this;
                }
            }
        }

        /// <summary>
        ///   Gets or sets Parent.
        /// </summary>
        public ManagedTreeNode Parent { get; set; }

        /// <summary>
        ///   Gets PreviousSibling.
        /// </summary>
        public ManagedTreeNode PreviousSibling
        {
            get
            {
                int index = Index;

                if (index <= 0)
                {
                    return null;
                }

                if (Parent == null)
                {
                    return AssociatedCollection == null ? null : AssociatedCollection.ElementAtOrDefault(index - 1);
                }

                return Parent[index - 1];
            }
        }

        /// <summary>
        ///   Gets or sets a value indicating whether Selected.
        /// </summary>
        public bool Selected
        {
            get
            {
                return (_state & StateSelected) > 0;
            }

            set
            {
                if (value)
                {
                    _state |= StateSelected;
                }
                else
                {
                    _state &= StateNotSelected;
                }
            }
        }

        /// <summary>
        ///   Gets or sets Text.
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        ///   The this.
        /// </summary>
        /// <param name="index">
        ///   The index.
        /// </param>
        /// <returns>
        ///   The <see cref="ManagedTreeNode" />.
        /// </returns>
        public ManagedTreeNode this[int index]
        {
            get
            {
                if (_items == null)
                {
                    return null;
                }

                // The list only exists after a child is added or CreateItems runs. Before that,
                // every index returns null rather than throwing.
                return _items[index];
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

            if (_items == null)
            {
                _items = new List<ManagedTreeNode>();
            }

            _items.Add(node);
            node.Parent = this;

            if (node.Count > 0)
            {
                HasGrandchildren = true;
            }

            // Adding to this node means the parent now has a grandchild. The flatten pass uses
            // that flag to choose between expanding this node itself or recursing into it.
            if (!_grandChildrenInitialised)
            {
                if (Parent != null)
                {
                    Parent.HasGrandchildren = true;
                }

                _grandChildrenInitialised = true;
            }

            // Modified walks up to the root and marks that root's collection dirty. A node that is
            // not yet attached to a collection marks nothing.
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

            if (_items == null)
            {
                _items = new List<ManagedTreeNode>();
            }

            // Null entries in the sequence are not checked and will throw when their Parent is
            // set. Nodes added before that point stay added.
            foreach (ManagedTreeNode managedTreeNode in addableNodes)
            {
                _items.Add(managedTreeNode);
                managedTreeNode.Parent = this;

                if (managedTreeNode.Count > 0)
                {
                    HasGrandchildren = true;
                }
            }

            // An empty sequence still sets the parent's HasGrandchildren flag, even though no
            // child was added.
            if (!_grandChildrenInitialised)
            {
                if (Parent != null)
                {
                    Parent.HasGrandchildren = true;
                }

                _grandChildrenInitialised = true;
            }

            Modified();
        }

        /// <summary>
        ///   The clear.
        /// </summary>
        public void Clear()
        {
            if (_items != null)
            {
                _items.Clear();
                // Setting the list to null makes Count return 0 and the indexer return null.
                // HasGrandchildren on the parent and _grandChildrenInitialised are not reset.
                _items = null;
                Modified();
            }
        }

        /// <summary>
        ///   The get enumerator.
        /// </summary>
        /// <returns>
        ///   The <see cref="IEnumerator" />.
        /// </returns>
        public IEnumerator<ManagedTreeNode> GetEnumerator()
        {
            if (_items == null)
            {
                return Enumerable.Empty<ManagedTreeNode>().GetEnumerator();
            }

            IEnumerator<ManagedTreeNode> response = _items.GetEnumerator();

            return response;
        }

        /// <summary>
        ///   The get enumerator.
        /// </summary>
        /// <returns>
        ///   The <see cref="IEnumerator" />.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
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

            if (_items == null)
            {
                _items = new List<ManagedTreeNode>();
            }

            // List.Insert accepts an index from 0 to Count inclusive and throws outside that
            // range. It throws before the parent link or the dirty flag change.
            _items.Insert(index, node);
            node.Parent = this;

            if (node.Count > 0)
            {
                HasGrandchildren = true;
            }

            if (!_grandChildrenInitialised)
            {
                if (Parent != null)
                {
                    Parent.HasGrandchildren = true;
                }

                _grandChildrenInitialised = true;
            }

            Modified();

            return node;
        }

        /// <summary>
        ///   The render text.
        /// </summary>
        /// <param name="graphics">
        ///   The graphics.
        /// </param>
        /// <param name="font">
        ///   The font.
        /// </param>
        /// <param name="left">
        ///   The left.
        /// </param>
        /// <param name="top">
        ///   The top.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// </exception>
        public virtual void RenderText(Graphics graphics, Font font, float left, float top)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            graphics.DrawString(
                Text, 
                font, 
                (_state & StateSelected) > 0 ? SystemBrushes.HighlightText : Brushes.Black, 
                left, 
                top);
        }

        /// <summary>
        ///   Support method for TreeBuilder. Does not check for null nodes. Does not initialise collection. Only used by
        ///   ClassModel.TreeBuilder.
        /// </summary>
        /// <param name="managedTreeNode">
        ///   The managed tree node.
        /// </param>
        internal void AddQ(ManagedTreeNode managedTreeNode)
        {
            // CreateItems must run first, or this throws on a null list. Modified is not called,
            // so the caller must mark the collection dirty after a batch.
            _items.Add(managedTreeNode);
            managedTreeNode.Parent = this;

            if (!_grandChildrenInitialised)
            {
                if (Parent != null)
                {
                    Parent.HasGrandchildren = true;
                }

                _grandChildrenInitialised = true;
            }
        }

        /// <summary>
        ///   Support method for TreeBuilder. Does not call Modified. Only used by ClassModel.TreeBuilder.
        /// </summary>
        /// <param name="managedTreeNode">
        ///   The managed tree node.
        /// </param>
        /// <returns>
        ///   The <see cref="ManagedTreeNode" />.
        /// </returns>
        internal ManagedTreeNode AddQr(ManagedTreeNode managedTreeNode)
        {
            _items.Add(managedTreeNode);
            managedTreeNode.Parent = this;

            if (!_grandChildrenInitialised)
            {
                if (Parent != null)
                {
                    Parent.HasGrandchildren = true;
                }

                _grandChildrenInitialised = true;
            }

            return managedTreeNode;
        }

        /// <summary>
        ///   The collapse.
        /// </summary>
        internal void Collapse()
        {
            IsExpanded = false;
            Modified();
        }

        /// <summary>
        ///   The create items.
        /// </summary>
        internal void CreateItems()
        {
            if (_items == null)
            {
                _items = new List<ManagedTreeNode>();
            }
        }

        /// <summary>
        ///   The expand.
        /// </summary>
        internal void Expand()
        {
            // A node with no children never becomes expanded, so an empty node cannot show an open
            // state.
            if (_items != null && _items.Count > 0)
            {
                IsExpanded = true;
                Modified();
            }
        }

        /// <summary>
        ///   Supports "operation" of TreeBuilder
        /// </summary>
        /// <param name="node">
        ///   The node.
        /// </param>
        internal void Remove(ManagedTreeNode node)
        {
            if (_items != null)
            {
                // The collection is not marked dirty, and the removed node keeps its Parent
                // reference.
                _items.Remove(node);
            }
        }

        /// <summary>
        ///   Sets the node's FlatIndex. Set internally.
        /// </summary>
        /// <param name="flatIndex">
        ///   The flat index.
        /// </param>
        internal void SetFlatIndex(int flatIndex)
        {
            FlatIndex = flatIndex;
        }

        /// <summary>
        ///   Sets the node's Index. Set internally.
        /// </summary>
        /// <param name="index">
        ///   The index.
        /// </param>
        internal void SetIndex(int index)
        {
            Index = index;
        }

        /// <summary>
        ///   Sets the parent collection as modified, relying on recursion to set the flat list to be updated.
        /// </summary>
        protected void Modified()
        {
            ManagedTreeNode rootNode;

            rootNode = this;

            // Only the root carries AssociatedCollection, so the walk must reach it. Marking an
            // intermediate node would have no effect.
            while (rootNode.Parent != null)
            {
                rootNode = rootNode.Parent;
            }

            if (rootNode.AssociatedCollection != null)
            {
                rootNode.AssociatedCollection.Modified();
            }
        }
    }
}
