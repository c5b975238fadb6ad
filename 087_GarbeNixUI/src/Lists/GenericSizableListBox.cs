/*
 * Shows items of T as an owner-drawn, scrollable list where each row may have its own height.
 * Painting and selection scrolling measure rows through the Renderer and cache their heights and
 * client rectangles. Hit testing, partial repaints and tooltip placement then read those caches,
 * and the item-collection events and resizing clear or shift them. Mouse clicks, combined with the
 * Ctrl and Shift state taken from key events, edit a set of selected indexes that stays aligned
 * with the items as they are inserted or removed. A thread-pool timer started on hover asks
 * subscribers for tooltip content and shows it on the UI thread.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Timers;
using System.Windows.Forms;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Panels;
using GarbeNix.UI.ToolTip;

namespace GarbeNix.UI.Lists
{
    public class GenericSizableListBox<T> : DoubleBufferedPanel
        where T : class
    {
        /// <summary>
        /// Elapsed is raised on a thread-pool thread, so HoverTimerElapsed marshals back to the UI
        /// thread; the constructor replaces the 400 ms interval with 850 ms.
        /// </summary>
        private readonly System.Timers.Timer _hoverTimer = new System.Timers.Timer(400) { };
        /// <summary>
        /// Heights by item index, filled lazily by OnPaint and the SelectedIndex setter; cleared
        /// whenever heights or positions may have changed.
        /// </summary>
        private readonly List<int> _itemHeights = new List<int>();
        /// <summary>
        /// Client-coordinate rectangles by item index, rebuilt from the current scroll offset on
        /// every paint; used for partial invalidation and tooltip placement.
        /// </summary>
        private readonly List<Rectangle> _itemLocations = new List<Rectangle>();
        private readonly EventableCollection<T> _items = new EventableCollection<T>();

        /// <summary>
        /// Only the keys matter and each value equals its key; the dictionary works as a set of
        /// selected indexes.
        /// </summary>
        private readonly Dictionary<int, int> _selectedItemIndexes = new Dictionary<int, int>();
        private bool _ctrlPressed;
        /// <summary>
        /// Anchor for Shift range selection; -1 means no anchor yet.
        /// </summary>
        private int _lastClickedItem = -1;
        private bool _shiftPressed;
        private ToolTipWindow _toolTipWindow;

        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges",
            Justification = "Timer is only active when needed.")]
        public GenericSizableListBox()
        {
            CurrentHoverItem = -1;
            Renderer = new GenericSizableListBoxRenderer<T>();
            AllowMultiSelect = true;
            TooltipAnchorType = ToolTipWindowAnchorType.LeftRightCentered;
            SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw |
                     ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            BackColor = Color.White;
            AutoScroll = true;
            HScroll = false;
            SetStyle(ControlStyles.Selectable, true);

            _items.Cleared += ItemsCleared;
            _items.Removed += ItemsRemoved;
            _items.Added += ItemsAdded;
            _items.Inserted += ItemsInserted;
            _items.Modified += ItemsModified;
            _hoverTimer.Elapsed += HoverTimerElapsed;
            _hoverTimer.Interval = 850;
        }

        public event EventHandler<ItemTooltipRequestedEventArgs<T>> ItemTooltipRequested;

        public event EventHandler SelectedIndexChanged;

        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi",
            Justification = "Is correct.")]
        public bool AllowMultiSelect { get; set; }

        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "AutoFocus",
            Justification = "Clearer as is.")]
        public bool AutoFocusOnMouseEnter { get; set; }

        /// <summary>
        ///     If multi select allowed returns first selected item else returns
        ///     the item selected.
        /// </summary>
        [Browsable(false)]
        public int SelectedIndex
        {
            // Returns the first key the dictionary enumerates, which with several selected items
            // is not necessarily the lowest index.
            get
            {
                if (_selectedItemIndexes.Count > 0)
                {
                    foreach (int value in _selectedItemIndexes.Keys)
                    {
                        return value;
                    }
                }

                return -1;
            }

            // Replaces the whole selection with one index and scrolls it into view; -1 only clears
            // the selection and raises SelectedIndexChanged.
            set
            {
                Rectangle testrect = ClientRectangle;
                try
                {
                    ClearSelection();
                    if (value == -1)
                    {
                        SelectedIndexChanged.Raise(this);
                    }

                    if (value != -1 && _items.Count > 0)
                    {
                        // The index is selected, and SelectedIndexChanged raised, before any
                        // scrolling; an index past the items makes the lookup of
                        // _itemLocations[value] throw, and the catch below ends the setter without
                        // scrolling.
                        AddSelectedItem(value);
                        // Cached rectangles do not reach the target yet (nothing painted that
                        // far), so every item is measured here to find its Top before scrolling.
                        // When Count equals value, the target has no rectangle yet, so this
                        // branch runs as well.
                        if (_itemLocations.Count <= value)
                        {
                            using (Graphics g = CreateGraphics())
                            {
                                int yLoc = AutoScrollPosition.Y;
                                for (int i = 0; i < _items.Count; i++)
                                {
                                    if (_itemHeights.Count <= i)
                                    {
                                        _itemHeights.Add(Renderer.MeasureItem(
                                            new GenericSizableListBoxMeasureItemEventArgs<T>(g, Font, _items[i],
                                                testrect)));
                                    }

                                    if (_itemLocations.Count <= i)
                                    {
                                        Rectangle itemRectangle = new Rectangle(0, yLoc, ClientRectangle.Right,
                                            _itemHeights[i]);
                                        _itemLocations.Add(itemRectangle);
                                    }
                                    else
                                    {
                                        Rectangle itemRectangle = _itemLocations[i];
                                        itemRectangle.Y = yLoc;
                                        itemRectangle.Height = _itemHeights[i];
                                        _itemLocations[i] = itemRectangle;
                                    }

                                    yLoc += _itemHeights[i];
                                }

                                // Total content height is the final yLoc minus the starting
                                // offset, so the scroll range covers every item, not only those
                                // painted so far.
                                AutoScrollMinSize = new Size(Width - 50, yLoc - AutoScrollPosition.Y);
                            }

                            // AutoScrollPosition reads back negative but is set with positive
                            // values, so negating it gives the current scroll distance; the item's
                            // client Top is added to it. Example: scrolled 100 down (Y = -100)
                            // with the target Top at 250 gives a new position of 350, putting the
                            // item at the top edge.
                            AutoScrollPosition = new Point(AutoScrollPosition.X,
                                (AutoScrollPosition.Y*-1) + _itemLocations[value].Top);
                        }
                        else if (_itemLocations.Count > value)
                        {
                            Rectangle itemRectangle = _itemLocations[value];
                            // A cached item that reaches past the bottom scrolls down just enough
                            // to show its bottom edge; one above the top scrolls up to its Top.
                            // Items already fully visible leave the scroll position alone.
                            if (itemRectangle.Bottom > ClientSize.Height)
                            {
                                AutoScrollPosition = new Point(AutoScrollPosition.X,
                                    (AutoScrollPosition.Y*-1) + (itemRectangle.Bottom - ClientSize.Height));
                            }
                            else if (itemRectangle.Top < 0)
                            {
                                AutoScrollPosition = new Point(AutoScrollPosition.X,
                                    (AutoScrollPosition.Y*-1) + itemRectangle.Top);
                            }
                        }
                    }
                }
                catch (ArgumentOutOfRangeException)
                {
                }
            }
        }

        public T SelectedItem
        {
            get
            {
                int index = SelectedIndex;
                // Returns null when nothing is selected, since T is a reference type.
                return index < 0 ? default(T) : _items[index];
            }

            set
            {
                // An item not in the list leaves the current selection unchanged.
                int selectedIndex = _items.IndexOf(value);
                if (selectedIndex >= 0)
                {
                    SelectedIndex = selectedIndex;
                }
            }
        }

        [Browsable(false)]
        public IEnumerable<int> SelectedItemIndexes
        {
            // A live view of the keys: it changes as the selection changes.
            get { return _selectedItemIndexes.Keys; }
        }

        [Browsable(false)]
        public IEnumerable<T> SelectedItems
        {
            // ToList takes a snapshot, so later selection changes do not alter the returned
            // sequence.
            get { return _selectedItemIndexes.Keys.Select(i => _items[i]).ToList(); }
        }

        public ToolTipWindowAnchorType TooltipAnchorType { get; set; }

        public sealed override bool AutoScroll
        {
            get { return base.AutoScroll; }

            set { base.AutoScroll = value; }
        }

        public sealed override Color BackColor
        {
            get { return base.BackColor; }

            set { base.BackColor = value; }
        }

        /// <summary>
        /// Set by OnMouseMove through ItemHitTest and reset to -1 when the mouse leaves;
        /// OnMouseDown uses it as the clicked item.
        /// </summary>
        public int CurrentHoverItem { get; set; }

        public EventableCollection<T> Items
        {
            get { return _items; }
        }

        public bool MouseIsDown { get; private set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public GenericSizableListBoxRenderer<T> Renderer { get; set; }

        public void Copy()
        {
            // Copies one ToString line per selected item, or every item when nothing is selected.
            var toCopy = new StringBuilder();
            if (_selectedItemIndexes.Count > 0)
            {
                foreach (int value in _selectedItemIndexes.Keys)
                {
                    toCopy.AppendLine(_items[value].ToString());
                }
            }
            else
            {
                foreach (T item in _items)
                {
                    toCopy.AppendLine(item.ToString());
                }
            }

            try
            {
                Clipboard.SetText(toCopy.ToString());
            }
            catch (ExternalException)
            {
                // This exception occurs during Automated UI testing.
                // Cannot interrupt this call in an automated testing environment.
            }
            catch (ThreadStateException)
            {
                // This exception occurs when calling SetText outside an STA. (ex UnitTests)
                // Cannot interrupt this call in an automated testing environment.
            }
        }

        protected void InvalidateItem(int index)
        {
            // Items without a cached rectangle repaint the whole control instead.
            if (_itemLocations.Count > index && index >= 0)
            {
                Invalidate(_itemLocations[index]);
            }
            else
            {
                Invalidate();
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "KeyEventArgs is never null according to R#.")]
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            // Modifier state is only seen through key events this control receives; OnMouseDown
            // reads these flags rather than the mouse event.
            _ctrlPressed = e.Control;
            _shiftPressed = e.Shift;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "KeyEventArgs is never null according to R#.")]
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            _ctrlPressed = e.Control;
            _shiftPressed = e.Shift;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            MouseIsDown = true;
            // The click target is the item last found under the mouse by OnMouseMove, not a new
            // hit test of e.
            int hover = CurrentHoverItem;
            if (hover < 0)
            {
                // A click on empty space clears the selection unless Ctrl multi-select is active,
                // in which case the selection is kept.
                if (!(_ctrlPressed && AllowMultiSelect))
                {
                    ClearSelection();
                    SelectedIndexChanged.Raise(this);
                    return;
                }
            }

            if (hover < 0)
            {
                return;
            }

            // Ctrl toggles the clicked item in or out of the selection.
            if (_ctrlPressed && AllowMultiSelect)
            {
                if (_selectedItemIndexes.ContainsKey(hover))
                {
                    RemoveSelectedItem(hover);
                }
                else
                {
                    AddSelectedItem(hover);
                }
            }
            else if (_shiftPressed && AllowMultiSelect && (_lastClickedItem != -1))
            {
                // Shift selects the inclusive range between the anchor and the clicked item in
                // either direction. Example: anchor 2, click 5 selects 2, 3, 4 and 5. Each
                // AddSelectedItem raises SelectedIndexChanged, once per item.
                ClearSelection();

                // Add in every item between the last clicked and the clicked item.
                if (_lastClickedItem > hover)
                {
                    for (int i = hover; i <= _lastClickedItem; i++)
                    {
                        AddSelectedItem(i);
                    }
                }
                else
                {
                    for (int i = _lastClickedItem; i <= hover; i++)
                    {
                        AddSelectedItem(i);
                    }
                }
            }
            else
            {
                // Clicking the only selected item changes nothing and raises no event.
                if (_selectedItemIndexes.ContainsKey(hover) && _selectedItemIndexes.Count == 1)
                {
                    return;
                }

                ClearSelection();
                AddSelectedItem(hover);
            }

            // Shift-clicks keep the anchor, so repeated Shift-clicks all extend from the same
            // item.
            if (_lastClickedItem == -1 || !_shiftPressed)
            {
                _lastClickedItem = hover;
            }

            Invalidate();
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            if (AutoFocusOnMouseEnter)
            {
                Form owner = FindForm();
                if (owner != null)
                {
                    // Walks nested ActiveControl chains to the innermost focused control so that a
                    // focused TextBox keeps focus; without a form the list takes focus.
                    IContainerControl container = owner;
                    while (container.ActiveControl is IContainerControl)
                    {
                        container = container.ActiveControl as IContainerControl;
                    }

                    if (container.ActiveControl is TextBox)
                    {
                        return;
                    }
                }

                Focus();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Repaints the row that lost its hover highlight. The timer keeps running, but
            // HandleHoverTimer ignores a hover index of -1.
            if (CurrentHoverItem >= 0)
            {
                InvalidateItem(CurrentHoverItem);
            }

            CurrentHoverItem = -1;
            HideToolTip();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Adorn the item. Set up hover tooltips.
            int item = ItemHitTest(e.Y);
            if (CurrentHoverItem != item)
            {
                HideToolTip();
                // Disabling and re-enabling restarts the countdown, so a tooltip appears only
                // after the pointer stays on one row for a full interval.
                _hoverTimer.Enabled = false;
                if (CurrentHoverItem >= 0)
                {
                    InvalidateItem(CurrentHoverItem);
                }

                CurrentHoverItem = item;
                if (CurrentHoverItem >= 0)
                {
                    InvalidateItem(CurrentHoverItem);
                    _hoverTimer.Enabled = true;
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            MouseIsDown = false;
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            // Scrolling moves every row, so the whole control is repainted.
            Invalidate();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Rectangle itemRectangle = new Rectangle();
            // Starts at the negative scroll offset so rectangles come out in client coordinates.
            // Example: heights 20 and 30 scrolled by 10 give rows at -10 and 10, and yLoc ends at
            // 40.
            int yLoc = AutoScrollPosition.Y;
            g.Clear(BackColor);
            Rectangle testrect = ClientRectangle;
            for (int i = 0; i < _items.Count; i++)
            {
                // Each item is measured once and cached until something clears _itemHeights.
                if (_itemHeights.Count <= i)
                {
                    _itemHeights.Add(
                        Renderer.MeasureItem(new GenericSizableListBoxMeasureItemEventArgs<T>(g, Font, _items[i], testrect))
                        );
                }

                if (_itemLocations.Count <= i)
                {
                    itemRectangle = new Rectangle(0, yLoc, ClientRectangle.Right, _itemHeights[i]);
                    _itemLocations.Add(itemRectangle);
                }
                else
                {
                    itemRectangle = _itemLocations[i];
                    itemRectangle.Y = yLoc;
                    itemRectangle.Height = _itemHeights[i];
                    _itemLocations[i] = itemRectangle;
                }

                // Every rectangle is updated, but only rows inside the clip area are drawn.
                if (e.ClipRectangle.IntersectsWith(itemRectangle))
                {
                    itemRectangle.Location = new Point(0, yLoc);
                    itemRectangle.Size = new Size(ClientRectangle.Right, _itemHeights[i]);
                    DrawItemState state = DrawItemState.Default;
                    if (_selectedItemIndexes.ContainsKey(i))
                    {
                        state |= DrawItemState.Selected;
                    }

                    if (CurrentHoverItem == i)
                    {
                        state |= DrawItemState.HotLight;
                    }

                    GenericSizableListBoxDrawItemEventArgs<T> eventArgs =
                        new GenericSizableListBoxDrawItemEventArgs<T>(g, Font, itemRectangle, _items[i], state,
                            MouseButtons, ForeColor, BackColor);
                    Renderer.DrawItem(eventArgs);
                }

                yLoc += _itemHeights[i];
            }

            // yLoc minus the starting offset is the full content height, in the example 40 - (-10)
            // = 50.
            AutoScrollMinSize = new Size(Width - 50, yLoc - AutoScrollPosition.Y);
            base.OnPaint(e);
        }

        protected override void OnResize(EventArgs eventargs)
        {
            // Row heights depend on the client width passed to MeasureItem, so a resize forces all
            // items to be measured and positioned again.
            _itemLocations.Clear();
            _itemHeights.Clear();
            base.OnResize(eventargs);
        }

        private void AddSelectedItem(int index)
        {
            // Index -1 clears the selection. An index already selected is not added twice, yet
            // SelectedIndexChanged is raised in every case.
            if (index == -1)
            {
                ClearSelection();
            }
            else if (!_selectedItemIndexes.ContainsKey(index))
            {
                _selectedItemIndexes.Add(index, index);
                InvalidateItem(index);
            }

            SelectedIndexChanged.Raise(this);
        }

        private void ClearSelection()
        {
            // Rows are repainted before the keys are dropped, while their indexes are still known.
            // No event is raised here; callers raise it.
            foreach (int index in _selectedItemIndexes.Keys)
            {
                InvalidateItem(index);
            }

            _selectedItemIndexes.Clear();
        }

        private void HandleHoverTimer()
        {
            _hoverTimer.Stop();
            _hoverTimer.Enabled = false;
            // The bounds check covers items removed or hover cleared between the timer starting
            // and firing.
            if (CurrentHoverItem >= 0 && CurrentHoverItem < _items.Count)
            {
                var e = new ItemTooltipRequestedEventArgs<T>(_items[CurrentHoverItem]);
                // Subscribers fill in Content; an empty Content shows no tooltip.
                ItemTooltipRequested.Raise(this, e);
                if (!string.IsNullOrEmpty(e.Content) && CurrentHoverItem < _itemLocations.Count)
                {
                    // The hovered index can lie beyond the cached rectangles if the caches were
                    // cleared since the last paint; no tooltip is shown then.
                    Rectangle tipItem = _itemLocations[CurrentHoverItem];
                    // The rectangle is converted to screen coordinates and narrowed by 10 pixels
                    // before the tooltip window is anchored to it.
                    tipItem.Location = PointToScreen(tipItem.Location);
                    tipItem.Size = new Size(tipItem.Size.Width - 10, tipItem.Size.Height);
                    _toolTipWindow = e.IsMarkup
                        ? ToolTipWindowFactory.CreateMarkupToolTip(e.Content, this, tipItem, e.Image, e.Timeout, null,
                            false, TooltipAnchorType)
                        : ToolTipWindowFactory.CreateTextToolTip(e.Content, this, tipItem, e.Image, e.Timeout, null,
                            false, TooltipAnchorType);

                    _toolTipWindow.Show();
                }
            }
        }

        /// <summary>
        /// Shifts every selected index at or after index by adder, so the selection follows its
        /// items. Example: selected {1, 4} with an insert at 3 becomes {1, 5}. The keys are
        /// collected into a list first because the dictionary cannot be changed while it is
        /// enumerated.
        /// </summary>
        private void HandleSelectedIndicesModification(int index, int adder)
        {
            var newIndicies = new List<int>();
            foreach (int declaration in _selectedItemIndexes.Keys)
            {
                if (declaration < index)
                {
                    newIndicies.Add(declaration);
                }
                else
                {
                    newIndicies.Add(declaration + adder);
                }
            }

            _selectedItemIndexes.Clear();
            foreach (int newIndex in newIndicies)
            {
                _selectedItemIndexes.Add(newIndex, newIndex);
            }
        }

        private void HideToolTip()
        {
            if (_toolTipWindow == null)
            {
                return;
            }

            // The window is disposed and the field cleared, so a second call does nothing.
            _toolTipWindow.Hide();
            _toolTipWindow.Dispose();
            _toolTipWindow = null;
        }

        private void HoverTimerElapsed(object sender, ElapsedEventArgs e)
        {
            // We need to synchronize with the main thread whenever we touch the GUI,
            // especially weak stuff like tooltips.
            if (InvokeRequired)
            {
                ControlHelper.InvokeSafe(this, new MethodInvoker(HandleHoverTimer));
            }
            else
            {
                HandleHoverTimer();
            }
        }

        /// <summary>
        /// Adds cached heights from the scroll offset until the running bottom passes y. Example:
        /// offset -30 with heights 20, 20, 20 and y = 5 gives bottoms -10 and 10, returning item 1.
        /// A y below the last measured row returns -1.
        /// </summary>
        private int ItemHitTest(int y)
        {
            int yLoc = AutoScrollPosition.Y;
            for (int i = 0; i < _itemHeights.Count; i++)
            {
                yLoc += _itemHeights[i];
                if (y < yLoc)
                {
                    return i;
                }
            }

            return -1;
        }

        private void ItemsAdded(object sender, AddedEventArgs<T> e)
        {
            // Unlike insertion, the height cache is kept here.
            HandleSelectedIndicesModification(e.Index, 1);
            Invalidate();
        }

        private void ItemsCleared(object sender, EventArgs e)
        {
            // Clearing the anchor keeps a later Shift-click from spanning indexes that no longer
            // exist.
            _lastClickedItem = -1;
            _itemHeights.Clear();
            _selectedItemIndexes.Clear();
            Invalidate();
        }

        private void ItemsInserted(object sender, AddedEventArgs<T> em)
        {
            // Every row at or after the insert point moves down, so all heights are measured
            // again.
            _itemHeights.Clear();
            HandleSelectedIndicesModification(em.Index, 1);
            Invalidate();
        }

        private void ItemsModified(object sender, AddedEventArgs<T> e)
        {
            _itemHeights.Clear();
            Invalidate();
        }

        private void ItemsRemoved(object sender, RemovedEventArgs<T> e)
        {
            _itemHeights.Clear();
            // The removed item's own index is dropped first, then the indexes above it move down
            // by one; {1, 2, 5} with item 2 removed becomes {1, 4}. Indexes below the removal stay
            // put, so no two keys can collide.
            _selectedItemIndexes.Remove(e.OldIndex);
            HandleSelectedIndicesModification(e.OldIndex, -1);
            Invalidate();
        }

        private void RemoveSelectedItem(int index)
        {
            _selectedItemIndexes.Remove(index);
            InvalidateItem(index);
            SelectedIndexChanged.Raise(this);
        }
    }
}
