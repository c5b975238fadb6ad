/*
 * A virtual-mode list view that shows a tree of groups and leaves as flat rows, drawing each row
 * through a replaceable renderer while the control tracks highlight, hover and Shift-anchor
 * indices itself. The item collection holds the tree and the selection by flat row index. After
 * changes, Modified resizes the virtual list and repaints, unless the control is suspended.
 * Keyboard and mouse handlers move the highlight and change the selection, and they ask the
 * renderer what a click on a row means: toggle a leaf's check, expand or collapse a group, or
 * check or uncheck a whole group.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Events;
using GarbeNix.Common.Helper;
using System.Collections.Generic;

namespace GarbeNix.UI.Lists
{
    /// <summary>
    /// Recursive Grouping List Box
    /// </summary>
    public class RecursiveGroupingListBox : DoubleBufferedListView
	{
	    /// <summary>
	    /// Created with a reference back to this control; selection, visibility and row lookups all
	    /// go through it by flat visible index.
	    /// </summary>
	    private readonly RecursiveGroupingListItemCollection _items;

	    /// <summary>
	    /// Set once the Shift anchor has been captured, so repeated key-down events while Shift is
	    /// held keep the first anchor; cleared when Shift is released.
	    /// </summary>
	    private bool _firstShiftPressedItemIndexSet;
	    /// <summary>
	    /// Row that keyboard actions act on and that draws with the highlight colour; -1 means no
	    /// row.
	    /// </summary>
	    private int _currentlyHighlightedIndex = -1;
	    /// <summary>
	    /// Row under the mouse pointer as last seen by OnMouseMove, or -1 when the pointer is off
	    /// every row.
	    /// </summary>
	    private int _currentlyHoveredIndex = -1;
	    /// <summary>
	    /// Start of Shift range selections; it stays -1 until Shift goes down while a valid row is
	    /// highlighted.
	    /// </summary>
	    private int _firstShiftPressedItemIndex = -1;
        /// <summary>
        /// Not readonly because SetRenderer can swap it after construction.
        /// </summary>
        private RecursiveGroupingListBoxRenderer _renderer;
	    /// <summary>
	    /// While true, both Modified overloads return at once; ResumeLayout clears it.
	    /// </summary>
	    private bool _suspended;

		public RecursiveGroupingListBox()
		{
            // Set up styles			
			this.MultiSelect = true;
		    this.DoubleBuffered = true;

            // Create objects
		    _items = new RecursiveGroupingListItemCollection(this);
		    _renderer = new RecursiveGroupingListBoxRenderer(this);

            // Wire events with handlers
            this.RetrieveVirtualItem += GroupingListBoxRetrieveVirtualItem;
		}
        
        /// <summary>
        /// Raised once per leaf whose check is set by a click, including each extra selected leaf,
        /// and for each leaf event a group raises during check-all or uncheck-all.
        /// </summary>
        public event EventHandler<RecursiveGroupingListLeafCheckedEventArgs> RecursiveItemChecked;

        /// <summary>
        /// In this class it is raised only when Enter selects the highlighted row; selection
        /// changes made with the mouse do not raise it.
        /// </summary>
        public event EventHandler<EventArgs> SelectedItemChanged;

        #region Properties

        [Category("Appearance"), Description("The colour of the headings.")]
        public Color? HeadingColor
        {
            get { return _renderer.HeadingColor; }
            set
            {
                // The colour lives on the renderer, so it does not carry over to a renderer passed
                // to SetRenderer; Invalidate repaints so the change shows at once.
                _renderer.HeadingColor = value;
                Invalidate();
            }
        }

        [Category("Appearance"), Description("The colour of the headings when highlighted.")]
        public Color? HeadingHighlightColor
        {
            get { return _renderer.HeadingHighlightColor; }
            set
            {
                _renderer.HeadingHighlightColor = value;
                Invalidate();
            }
        }

        public RecursiveGroupingListItemCollection Items { get { return _items; } }

        /// <summary>
        /// The first selected item according to the collection, not the ListView's own selection.
        /// </summary>
        public RecursiveGroupingListItem SelectedItem { get { return _items.FirstSelectedItem; } }

        public IEnumerable<RecursiveGroupingListItem> SelectedItems { get { return _items.SelectedItems; } }

        /// <summary>
        /// Sealed so that DoubleBuffered can be set in this class's constructor.
        /// </summary>
        protected sealed override bool DoubleBuffered
        {
            get { return base.DoubleBuffered; }
            set { base.DoubleBuffered = value; }
        }

        #endregion

        #region Methods



        public void Add(RecursiveGroupingListItem item)
        {
            _items.Add(item);
        }

        public void Clear()
        {
            _items.Clear();
        }

        /// <summary>
        /// Both direct clicks and the group forwarding handlers end here, so subclasses overriding
        /// this see every check change.
        /// </summary>
        public virtual void OnRecursiveItemChecked(RecursiveGroupingListLeafCheckedEventArgs e)
        {
            EventHandlerExtensions.Raise(RecursiveItemChecked, this, e);
        }

        /// <summary>
        /// Unlike the Control layout methods, these pair only toggles the flag that gates Modified.
        /// </summary>
        public void ResumeLayout()
        {
            _suspended = false;
            // A single full refresh catches up on every Modified call that was dropped while
            // suspended.
            Modified();
        }

        public void SuspendLayout()
        {
            _suspended = true;
        }

        internal void Modified()
        {
            if (_suspended) return;

            // Row count follows the collection's visible count, so the ListView only asks for rows
            // the collection says are shown.
            VirtualListSize = _items.VisibleCount;

            Invalidate();
        }

        /// <summary>
        /// Repaints a single row; indices below zero or past the last row are ignored, so callers
        /// may pass -1 for "no highlight" without checking.
        /// </summary>
        internal void Modified(int index)
        {
            if (_suspended) return;
            if (index < 0) return;
            // The range check keeps GetItemRect from being called with an index past the last row.
            if (index >= VirtualListSize) return;

            Invalidate(GetItemRect(index));
        }

		#endregion

		#region Overridden Methods

		/// <summary>
		/// Rows whose ListViewItem has no model item in Tag, as produced for a missing index, are
		/// left blank.
		/// </summary>
		protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e)
		{
			if (e == null || e.Item == null) return;
			
			var item = e.Item.Tag as RecursiveGroupingListItem;
			if (item == null) return;

            // Selection state comes from the collection rather than the ListView, and the
            // highlight flag from the keyboard row.
            _renderer.RenderItem(item, e.Graphics, e.Bounds, e.ItemIndex, _items.IsSelected(e.ItemIndex), e.ItemIndex == _currentlyHighlightedIndex);
		}
        
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#.")]
		protected override void OnKeyDown(KeyEventArgs e)
		{
            // Shift going down fixes the anchor for later Shift-arrow or Shift-click ranges.
            if ((e.KeyData & Keys.ShiftKey) == Keys.ShiftKey || (e.KeyData & Keys.RShiftKey) == Keys.RShiftKey)
            {
                // Captured only once per press and only for a valid highlighted row, so key repeat
                // does not move the anchor.
                if (_firstShiftPressedItemIndexSet == false && _currentlyHighlightedIndex >= 0 && _currentlyHighlightedIndex < this.VirtualListSize)
                {
                    _firstShiftPressedItemIndex = _currentlyHighlightedIndex;
                    _firstShiftPressedItemIndexSet = true;
                }
            }

            base.OnKeyDown(e);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#.")]
		protected override void OnKeyUp(KeyEventArgs e)
		{
            // Arrow navigation, Enter and Space are handled when the key is released, not when it
            // is pressed.
            if ((e.KeyData & Keys.ShiftKey) == Keys.ShiftKey || (e.KeyData & Keys.RShiftKey) == Keys.RShiftKey)
            {
                _firstShiftPressedItemIndexSet = false;
            }
            else if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down)
            {
                int newHighlightedIndex = e.KeyCode == Keys.Up
                    ? _items.FindPreviousItemIndex(_currentlyHighlightedIndex)
                    : _items.FindNextItemIndex(_currentlyHighlightedIndex);

                // Shift plus arrow replaces the selection with the range from the anchor to the
                // new row, then refreshes everything since many rows may change.
                if ((e.Modifiers & Keys.Shift) > 0 && this.MultiSelect)
                {
                    this.SelectItemRange(_firstShiftPressedItemIndex, newHighlightedIndex);
                    this.Modified();
                }

                // Plain arrows move only the highlight and leave the selection as it was.
                this.SetCurrentlyHighlightedIndex(newHighlightedIndex);
            }
            else
            {
                switch (e.KeyData)
                {
                    // Enter makes the highlighted row the only selected row.
                    case Keys.Enter:
                        if (_currentlyHighlightedIndex >= 0 && _currentlyHighlightedIndex < this.VirtualListSize)
                        {
                            _items.SetSelectedIndex(_currentlyHighlightedIndex);
                            this.Modified();
                            SelectedItemChanged.Raise(this, EventArgs.Empty);
                        }
                        break;
                    // Space toggles the highlighted row in multi-select mode, otherwise selects
                    // only it, and repaints just that row.
                    case Keys.Space:
                        if (_currentlyHighlightedIndex >= 0 && _currentlyHighlightedIndex < this.VirtualListSize)
                        {
                            if (this.MultiSelect)
                            {
                                _items.NegateSelectedIndex(_currentlyHighlightedIndex);
                            }
                            else
                            {
                                _items.SetSelectedIndex(_currentlyHighlightedIndex);
                            }
                            this.Modified(_currentlyHighlightedIndex);
                        }
                        break;
                }
            }

            base.OnKeyUp(e);
		}

        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily", Justification = "False positive.")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
		protected override void OnMouseClick(MouseEventArgs e)
		{
            // Updates the hover index and the renderer's pointer position from the click point, so
            // the click acts on the row under the pointer even if no move event came first.
            OnMouseMove(e);

                // ensure the index is in the correct range
            if (_currentlyHoveredIndex >= 0 && _currentlyHoveredIndex < this.VirtualListSize
                &&
                e.Button == MouseButtons.Left
                )
            {
                var item = _items.GetItemAtIndex(_currentlyHoveredIndex);
                if (item != null)
                {
                    // The renderer decides from the item and its row rectangle which part of the
                    // row was hit, using the position passed in OnMouseMove.
                    ItemClickAction action = _renderer.GetClickAction(item, this.GetItemRect(_currentlyHoveredIndex));
                    var leaf = item as RecursiveGroupingListLeaf;
                    switch (action)
                    {
                        case ItemClickAction.ToggleCheck:
                            {
                                if (leaf != null)
                                {
                                    // if the clicked item is selected, toggle it and give all the other selected items the same value
                                    if (_items.IsSelected(_currentlyHoveredIndex))
                                    {
                                        // Example: leaves at rows 2, 4 and 5 are selected and all
                                        // unchecked; clicking row 4's box checks it, then rows 2
                                        // and 5 are set to checked too, each raising the event
                                        // even if it already had that value.
                                        leaf.Checked = !leaf.Checked;
                                        OnRecursiveItemChecked(new RecursiveGroupingListLeafCheckedEventArgs(leaf));
                                        bool hoveredItemValue = leaf.Checked;
                                        Modified(_currentlyHoveredIndex);
                                        // Each ancestor row up to the root is repainted as well,
                                        // walking Parent until null.
                                        var index = leaf.Parent;
                                        while (index != null)
                                        {
                                            Modified(index.FlatIndex);
                                            index = index.Parent;
                                        }

                                        foreach (var tempSelectedIndex in _items.SelectedIndicesSnapshot)
                                        {
                                            if (tempSelectedIndex != _currentlyHoveredIndex)
                                            {
                                                // Selected rows that are not leaves are skipped.
                                                leaf = _items.GetItemAtIndex(tempSelectedIndex) as RecursiveGroupingListLeaf;
                                                if (leaf != null)
                                                {
                                                    leaf.Checked = hoveredItemValue;
                                                    OnRecursiveItemChecked(new RecursiveGroupingListLeafCheckedEventArgs(leaf));
                                                    Modified(tempSelectedIndex);
                                                    index = leaf.Parent;
                                                    while (index != null)
                                                    {
                                                        Modified(index.FlatIndex);
                                                        index = index.Parent;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // An unselected leaf is toggled alone; the selection is
                                        // not touched.
                                        leaf.Checked = !leaf.Checked;
                                        OnRecursiveItemChecked(new RecursiveGroupingListLeafCheckedEventArgs(leaf));
                                        Modified(_currentlyHoveredIndex);

                                        var groupItem = leaf.Parent;
                                        while (groupItem != null)
                                        {
                                            Modified(groupItem.FlatIndex);
                                            groupItem = groupItem.Parent;
                                        }
                                    }
                                    
                                    // Returning here means a check-box click neither changes the
                                    // selection nor reaches base.OnMouseClick.
                                    return;
                                }
                                // ToggleCheck on a non-leaf falls through to the selection code
                                // below, which does nothing because leaf is null.
                                break;
                            }
                        case ItemClickAction.ToggleState:
                            {
                                var group = item as RecursiveGroupingListGroup;
                                if (group != null)
                                {
                                    _items.ChangeState(group);
                                    return;
                                }
                                break;
                            }
                        case ItemClickAction.CheckAll:
                            {
                                var group = item as RecursiveGroupingListGroup;
                                if (group != null)
                                {
                                    // The handler is attached only around CheckAll, so the group's
                                    // per-leaf events are forwarded as RecursiveItemChecked;
                                    // detaching it afterwards keeps later group events from being
                                    // forwarded again.
                                    group.LeafChecked += GroupLeafChecked;
                                    group.CheckAll();
                                    group.LeafChecked -= GroupLeafChecked;
                                    // A full refresh follows because any number of leaf rows may
                                    // have changed.
                                    Modified();
                                    return;
                                }
                                break;
                            }
                        case ItemClickAction.UncheckAll:
                            {
                                var group = item as RecursiveGroupingListGroup;
                                if (group != null)
                                {
                                    // Same pattern as check-all: forward per-leaf events only
                                    // while UncheckAll runs.
                                    group.LeafUnchecked += GroupLeafUnchecked;
                                    group.UncheckAll();
                                    group.LeafUnchecked -= GroupLeafUnchecked;
                                    Modified();
                                    return;
                                }
                                break;
                            }
                    }

                    // if this is a leaf node
                    if (leaf != null)
                    {
                        // if multiple selection is enabled
                        if (this.MultiSelect == true)
                        {
                            // if the ctrl key is being pressed down, add to the selection and return
                            if ((ModifierKeys & Keys.Control) > 0)
                            {
                                // Ctrl toggles this row in the selection; moving the highlight
                                // repaints this row, so no full refresh is needed.
                                _items.NegateSelectedIndex(_currentlyHoveredIndex);
                                this.SetCurrentlyHighlightedIndex(_currentlyHoveredIndex);
                                return;
                            }

                            // if the shift key is being pressed down, add a range to the selection and return
                            if ((ModifierKeys & Keys.Shift) > 0)
                            {
                                // Example: anchor 7, clicked row 3; rows 3 to 7 become the
                                // selection.
                                this.SelectItemRange(_firstShiftPressedItemIndex, _currentlyHoveredIndex);
                                this.SetCurrentlyHighlightedIndex(_currentlyHoveredIndex);
                                this.Modified();
                                return;
                            }
                        }

                        // otherwise select only this item
                        _items.SetSelectedIndex(_currentlyHoveredIndex);
                        this.SetCurrentlyHighlightedIndex(_currentlyHoveredIndex);
                        this.Modified();
                    }
                }
            }

            // Reached only when no branch above returned: plain leaf selection, non-left buttons,
            // clicks off every row, or actions that did not apply to the item.
            base.OnMouseClick(e);
		}
		
		protected override void OnMouseLeave(EventArgs e)
		{
            // The hover index is not reset here; it changes on the next mouse move.
            _renderer.OnMouseLeave();
			base.OnMouseLeave(e);
		}
		
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
		protected override void OnMouseMove(MouseEventArgs e)
		{
            var item = this.GetItemAt(e.X, e.Y);
            if (item != null)
            {
                // Hover index and renderer hover position are kept in step on every move.
                _renderer.OnMouseMove(item.Index, e.Location);
                _currentlyHoveredIndex = item.Index;
            }
            else
            {
                _renderer.OnMouseMove(-1, e.Location);
                _currentlyHoveredIndex = -1;
            }
            base.OnMouseMove(e);
		}

        /// <summary>
        /// Does not repaint, and colours set on the previous renderer are not copied to the new
        /// one.
        /// </summary>
        protected void SetRenderer(RecursiveGroupingListBoxRenderer renderer)
        {
            _renderer = renderer;
        }

		#endregion

		#region Event Handlers

        /// <summary>
        /// Supplies rows on demand; the model item goes into Tag so OnDrawSubItem can read it back,
        /// and a missing item yields an empty row with no Tag.
        /// </summary>
        private void GroupingListBoxRetrieveVirtualItem(object sender, RetrieveVirtualItemEventArgs e)
        {
            var item = this._items.GetItemAtIndex(e.ItemIndex);

            e.Item = 
                item == null 
                ?
                new ListViewItem(string.Empty)
                :
                new ListViewItem(item.Text) {Tag = item};
        }

        /// <summary>
        /// Forwards each leaf check raised by a group during CheckAll.
        /// </summary>
        private void GroupLeafChecked(object sender, RecursiveGroupingListLeafCheckedEventArgs e)
        {
            this.OnRecursiveItemChecked(e);
        }

        /// <summary>
        /// Forwards each leaf uncheck raised by a group during UncheckAll.
        /// </summary>
        private void GroupLeafUnchecked(object sender, RecursiveGroupingListLeafCheckedEventArgs e)
        {
            this.OnRecursiveItemChecked(e);
        }

        #endregion

        /// <summary>
        /// Accepts the ends in either order; the first index replaces the selection and the rest
        /// are added, so every row between the two, whatever its type, ends up selected.
        /// </summary>
        private void SelectItemRange(int firstItemIndex, int lastItemIndex)
        {
            var inverted = firstItemIndex > lastItemIndex;
            var startIndex = inverted ? lastItemIndex : firstItemIndex;
            var endIndex = inverted ? firstItemIndex : lastItemIndex;

            _items.SetSelectedIndex(startIndex);

            for (var i = startIndex + 1; i <= endIndex; i++)
            {
                _items.AddSelectedIndex(i);
            }
        }

        /// <summary>
        /// The old row is repainted before the field is overwritten so its highlight is cleared;
        /// then the new row is repainted with it.
        /// </summary>
        private void SetCurrentlyHighlightedIndex(int newIndex)
        {
            this.Modified(this._currentlyHighlightedIndex);
            this._currentlyHighlightedIndex = newIndex;
            this.Modified(this._currentlyHighlightedIndex);
        }
    }
}
