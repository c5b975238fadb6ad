#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;

#endregion

namespace GarbeNix.UI.Lists
{
	/// <summary>
	/// A list view control which only draws the items currently in view.
	/// </summary>
	public sealed class ListViewX : UserControl
	{
		#region Constants and Fields

		private const int ItemSpacing = 0;
		private const string TestText = "!$&*()qlg";

		private static readonly InternalDefaultComparer DefaultComparer = new InternalDefaultComparer();
		private readonly EventableCollection<ListViewXColumn> _columns = new EventableCollection<ListViewXColumn>();
		private readonly EventableSortedList<ListViewXItem> _items = new EventableSortedList<ListViewXItem>(DefaultComparer);
		private readonly Collection<ListViewXItem> _itemsInBlockSelectionOperation = new Collection<ListViewXItem>();
		private readonly object _lockObject = new object();
		private readonly VScrollBar _vScrollBar = new VScrollBar();
		private int _beginUpdateCount;
		private IComparer<ListViewXItem> _comparer;
		private bool _calculatedHeightsAreDirty = true;
		private Color? _disabledBackColor;
		private Color _disabledForeColor = DisabledForeColorDefault;
		private Rectangle? _dragBoxFromMouseDown;
		private Point? _dragStartAt;
		private int _headerHeight = 16;
		private Color _headersBackColour = Color.FromArgb(64, Color.Black);
		private Padding _headersPadding = new Padding(4);
		private int _innerItemHeight = 16;
		private int _itemHeight = 16;
		private Padding _itemsPadding = new Padding(4);
		private long _lastItemSeqNumber;
		private Graphics _measurementGraphics;
		private Point _mouseCurrentPos;
		private Point? _mouseDownAt;
		private bool _nonSelectedItemImagesHaveReducedSaturation;
		private ListViewXColumn _primarySortedColumn;
		private ListViewXColumn _secondarySortedColumn;
		private ListViewXItem _selectionCentreItem;
		private Color? _selectionColor;
		private ImageList _smallImages;
		private bool _showHeaders = true;
		private SortOrder _sortOrder = SortOrder.Ascending;
		private int _topIndex;

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see c>ListViewX</see> class.
		/// </summary>
		public ListViewX()
		{
			DoubleBuffered = true;
			TabStop = true;

			SetStyle(ControlStyles.SupportsTransparentBackColor, true);

			_items.Adding += ItemsAdding;
			_items.Added += ItemsAdded;
			_items.Removed += ItemsRemoved;
			_items.Clearing += ItemsClearing;
			_items.Cleared += ItemsCleared;
			_items.Sorted += ItemsSorted;

			_columns.Added += ColumnsAdded;
			_columns.Removed += ColumnsRemoved;
			_columns.Clearing += ColumnsClearing;
			_columns.Cleared += ColumnsCleared;

			_vScrollBar.Parent = this;
			_vScrollBar.Dock = DockStyle.Right;
			_vScrollBar.Scroll += VScrollBarScroll;

			ItemPadding = new Padding(4, 1, 4, 1);
			HeaderPadding = new Padding(4, 1, 4, 1);
			}

		#region Events and Delegates

		/// <summary>
		/// Occurs when the hovered item changes on the ListViewX control.
		/// </summary>
		public event EventHandler HoveredIndexChanged;

		/// <summary>
		/// Occurs when the selected index changes on the ListViewX.
		/// </summary>
		public event EventHandler SelectedIndexChanged;

		#endregion

		#region Properties

		/// <summary>
		/// Gets the rectangle that represents the actual .NET client area of the control
		/// (bounds - scrollbars - padding).
		/// </summary>
		public new Rectangle ClientRectangle
		{
			get
			{
				// The scroll bar width is subtracted only while the bar is enabled, and the
				// control Padding is then applied inside that area.
				Rectangle r = new Rectangle(0, 0, (_vScrollBar.Enabled ? base.ClientSize.Width - _vScrollBar.Width : base.ClientSize.Width),
					base.ClientSize.Height);
				return r.ApplyPadding(Padding);
			}
		}

		/// <summary>
		/// Gets the size of the client area (ClientRectangle.Size).
		/// </summary>
		public new Size ClientSize
		{
			get {
				return ClientRectangle.Size;
			}
		}

		/// <summary>
		/// Gets the collection of columns that belong to the ListViewX.
		/// </summary>
		public EventableCollection<ListViewXColumn> Columns
		{
			get
			{
				return _columns;
			}
		}

		/// <summary>
		/// Gets or sets a comparer to use when sorting items. This takes precedence over the sorting order.
		/// If set to null, you can re-enable normal sorting by setting the sorting order.
		/// </summary>
		[DefaultValue(null)]
		public IComparer<ListViewXItem> Comparer
		{
			get
			{
				return _comparer;
			}
			set
			{
				_comparer = value;
				// Passing null restores the built-in comparer, which sorts by column and
				// SortOrder.
				_items.Comparer = value ?? DefaultComparer;
			}
		}

		/// <summary>
		/// Gets or sets the background color of the ListViewX if it is disabled
		/// </summary>
		[DefaultValue(null)]
		public Color? DisabledBackColor
		{
			get
			{
				return _disabledBackColor;
			}
			set
			{
				_disabledBackColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the color for items which are disabled
		/// </summary>
		public Color DisabledForeColor
		{
			get
			{
				return _disabledForeColor;
			}
			set
			{
				_disabledForeColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets the currently-focused item. Can return null.
		/// In a single-select listbox this is also exactly the same as the "SelectedItem".
		/// </summary>
		public ListViewXItem FocusedItem
		{
			get {
				return _items.FirstOrDefault(item => item.Focused);
			}
		}

		/// <summary>
		/// Gets the rectangle inside of which all headers are drawn.
		/// </summary>
		public Rectangle HeadersRectangle
		{
			get
			{
				if (!_showHeaders)
				{
					return Rectangle.Empty;
				}
				Rectangle area = ClientRectangle;
				area = area.ApplyPadding(_headersPadding);
				return new Rectangle(area.Left, area.Top, area.Width, _headerHeight);
			}
		}

		/// <summary>
		/// Gets or sets whether or not headers are drawn on the ListViewX control.
		/// </summary>
		public ColumnHeadersStyle HeadersStyle
		{
			get
			{
				if (!_showHeaders)
				{
					return ColumnHeadersStyle.Invisible;
				}
				return ColumnHeadersStyle.Default;
			}
			set
			{
				_showHeaders = value == ColumnHeadersStyle.Default;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets the currently-highlighted item. Can return null.
		/// </summary>
		public ListViewXItem HoveredItem
		{
			get {
				return _items.FirstOrDefault(item => item.Hovered);
			}
		}

		/// <summary>
		/// Gets or sets the inner padding which is affecting both headers and items.
		/// </summary>
		public Padding InnerPadding
		{
			get
			{
				return _itemsPadding;
			}
			set
			{
				_itemsPadding = value;
				_headersPadding = value;
				OnHeightAffectingPropertyChanged();
				Invalidate();
			}
		}

		/// <summary>
		/// Gets the collection of items in the list.
		/// </summary>
		public EventableSortedList<ListViewXItem> Items
		{
			get
			{
				return _items;
			}
		}

		/// <summary>
		/// Gets the rectangle inside of which all items are drawn.
		/// </summary>
		public Rectangle ItemsRectangle
		{
			get
			{
				Rectangle area = ClientRectangle;
				area = area.ApplyPadding(_itemsPadding);
				if (_showHeaders)
				{
					// Moves the item area down below the header band and its vertical padding.
					area = area.ApplyPadding(new Padding(0, _headerHeight + _headersPadding.Vertical, 0, 0));
				}
				return area;
			}
		}

		/// <summary>
		/// Gets or sets whether multiple elements can be selected at once.
		/// </summary>
		[DefaultValue(false)]
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "In keeping with framework controls.")]
		public bool MultiSelect { get; set; }

		/// <summary>
		/// Gets or sets whether SmallImages should be reduced in saturation if the
		/// relevant items are not selected.
		/// </summary>
		[DefaultValue(false)]
		public bool NonSelectedItemImagesHaveReducedSaturation
		{
			get
			{
				return _nonSelectedItemImagesHaveReducedSaturation;
			}
			set
			{
				_nonSelectedItemImagesHaveReducedSaturation = value;
				OnImageListChanged();
			}
		}

		/// <summary>
		/// Gets the padding (inside the ClientRectangle) for the ListViewX header.
		/// </summary>
		internal Padding HeaderPadding { get; private set; }

		/// <summary>
		/// An informational property used for drawing. Will be either 1 or 2 depending on the size of the items.
		/// </summary>
		internal int HighlightBorderWidth
		{
			get
			{
				if (_itemHeight < 32)
				{
					return 1;
				}
				return 2;
			}
		}

		/// <summary>
		/// Gets the padding (inside the ClientRectangle) for the ListViewX items.
		/// </summary>
		internal Padding ItemPadding { get; private set; }

		/// <summary>
		/// Gets or sets the primary column by which the ListViewX is sorted.
		/// </summary>
		[DefaultValue(null)]
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ListViewX", Justification = "Spelling is correct.")]
		public ListViewXColumn PrimarySortedColumn
		{
			get
			{
				return _primarySortedColumn;
			}
			set
			{
				if (value != null)
				{
					if (value.ListView != this)
					{
						throw new InvalidOperationException("You can only sort by columns which are a member of this ListViewX.");
					}
				}
				_primarySortedColumn = value;
				OnSortNeeded();
			}
		}

		/// <summary>
		/// Gets the "reordered" list of columns - i.e. the columns in their displayed order.
		/// </summary>
		internal ReadOnlyCollection<ListViewXColumn> ReorderedColumns
		{
			get
			{
				Collection<ListViewXColumn> re = new Collection<ListViewXColumn>();
				foreach (ListViewXColumn item in _columns)
				{
					re.Add(item);
				}
				return new ReadOnlyCollection<ListViewXColumn>(re);
			}
		}

		/// <summary>
		/// Gets or sets the secondary column by which the ListViewX is sorted.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ListViewX", Justification = "Spelling is correct.")]
		[DefaultValue(null)]
		public ListViewXColumn SecondarySortedColumn
		{
			get
			{
				return _secondarySortedColumn;
			}
			set
			{
				if (value != null)
				{
					if (value.ListView != this)
					{
						throw new InvalidOperationException("You can only sort by columns which are a member of this ListViewX.");
					}
				}
				_secondarySortedColumn = value;
				OnSortNeeded();
			}
		}

		/// <summary>
		/// Gets the currently-selected Item - will return null if there are no items selected.
		/// </summary>
		public ListViewXItem SelectedItem
		{
			get
			{
				ReadOnlyCollection<ListViewXItem> items = SelectedItems;
				if (items.Count == 0)
				{
					return null;
				}
				return items[0];
			}
		}

		/// <summary>
		/// Gets a list of all the selected items.
		/// </summary>
		public ReadOnlyCollection<ListViewXItem> SelectedItems
		{
			get
			{
				var ret = new Collection<ListViewXItem>();
				_items.Where(x => x.Selected).Each(ret.Add);
				return new ReadOnlyCollection<ListViewXItem>(ret);
			}
		}

		/// <summary>
		/// Gets or sets the color for items which are selected
		/// </summary>
		[DefaultValue(null)]
		public Color? SelectionColor
		{
			get
			{
				return _selectionColor;
			}
			set
			{
				_selectionColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets the rectangle forming the selection area on a multi-select ListViewX.
		/// Returns null if no selection operation is taking place.
		/// </summary>
		public Rectangle? SelectionRect
		{
			get
			{
				if (!MultiSelect)
				{
					return null;
				}
				if (!_dragStartAt.HasValue)
				{
					return null;
				}
				Point topLeft = new Point(Math.Min(_dragStartAt.Value.X, _mouseCurrentPos.X),
					Math.Min(_dragStartAt.Value.Y, _mouseCurrentPos.Y));
				Point bottomRight = new Point(Math.Max(_dragStartAt.Value.X, _mouseCurrentPos.X),
					Math.Max(_dragStartAt.Value.Y, _mouseCurrentPos.Y));
				return new Rectangle(topLeft, new Size(bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y));
			}
		}

		/// <summary>
		/// Gets the drawing graphics used to measure text before drawing.
		/// </summary>
		internal Graphics Graphics
		{
			get
			{
				// Created once and cached for text measurement for the life of the control.
				if (_measurementGraphics == null)
				{
					_measurementGraphics = CreateGraphics();

					_measurementGraphics.SmoothingMode = SmoothingMode.HighQuality;
					_measurementGraphics.CompositingQuality = CompositingQuality.HighQuality;
				}
				return _measurementGraphics;
			}
		}

		/// <summary>
		/// Gets or sets the ImageList used for the small images of each list item.
		/// </summary>
		[DefaultValue(null)]
		public ImageList SmallImages
		{
			get
			{
				return _smallImages;
			}
			set
			{
				_smallImages = value;
				OnImageListChanged();
			}
		}

		/// <summary>
		/// Gets or sets the current sorting method. One of Ascending, Descending, or None.
		/// </summary>
		[DefaultValue(SortOrder.Ascending)]
		public SortOrder SortOrder
		{
			get
			{
				return _sortOrder;
			}
			set
			{
				_sortOrder = value;
				OnSortNeeded();
			}
		}

		internal ReadOnlyCollection<ListViewXColumn> VisibleReorderedColumns
		{
			get
			{
				Collection<ListViewXColumn> re = new Collection<ListViewXColumn>();

				_columns.Where(column => column.Visible).Each(re.Add);

				return new ReadOnlyCollection<ListViewXColumn>(re);
			}
		}

		/// <summary>
		/// Gets the colour used for selected items.
		/// Reflects the value of 'SelectionColor' if it is set, else uses the
		/// system colour.
		/// </summary>
		internal Color SelectionColourInternal
		{
			get
			{
				if (_selectionColor.HasValue)
				{
					return _selectionColor.Value;
				}
				return Color.FromKnownColor(KnownColor.Highlight);
			}
		}
		private static Color DisabledForeColorDefault
		{
			get {
				return Color.FromKnownColor(KnownColor.GrayText);
			}
		}

		private ListViewXItem FirstSelectableItem
		{
			get {
				return _items.FirstOrDefault(item => item.Enabled);
			}
		}

		/// <summary>
		/// Scans from the end toward index 1. Index 0 is never examined, so when only item 0 is
		/// enabled the result is null.
		/// </summary>
		private ListViewXItem LastSelectableItem
		{
			get
			{
				for (int index = _items.Count - 1; index > 0; index--)
				{
					if (_items[index].Enabled)
					{
						return _items[index];
					}
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the number of items that can fit onto the control.
		/// </summary>
		private int MaxFullItemsOnScreen
		{
			get
			{
				// One less than the whole rows that fit, so the value is used as an inclusive
				// offset from TopIndex. Example: a 160px area with 16px rows gives 9, so rows
				// TopIndex to TopIndex+9 are full. If the area is shorter than one row, the value
				// goes negative.
				return ItemsRectangle.Height/_itemHeight - 1;
			}
		}

		/// <summary>
		/// Gets how many items that can fit onto the control, including partial rows.
		/// </summary>
		private int MaxPartialItemsOnScreen
		{
			get
			{
				return MaxFullItemsOnScreen + 1;
			}
		}

		/// <summary>
		/// Gets the index of the first top-most visible item.
		/// </summary>
		private int TopIndex
		{
			get
			{
				return CapTopIndex(_topIndex);
			}
			set
			{
				int val = CapTopIndex(value);
				if (val != _topIndex)
				{
					_topIndex = val;
					ReviewScrollBars();
					Invalidate();
				}
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Ensures that all layout is suspended on the control - you may also need to manually maintain a
		/// form BeginUpdate call.
		/// </summary>
		public void BeginUpdate()
		{
			lock (_lockObject)
			{
				_beginUpdateCount++;
			}
		}

		/// <summary>
		/// Ends a block which was called under <see cref="BeginUpdate()">BeginUpdate()</see>.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "EndUpdate", Justification = "Spelling is correct")]
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "BeginUpdate", Justification = "Spelling is correct")]
		public void EndUpdate()
		{
			// The counter is decremented before the check. An unmatched call therefore throws only
			// after the counter has already gone negative.
			lock (_lockObject)
			{
				// Repaints and recomputes the scroll bars only when the outermost update block
				// ends. Nested blocks do nothing until then.
				if (--_beginUpdateCount == 0)
				{
					ReviewScrollBars();
					Invalidate();
				}
				if (_beginUpdateCount < 0)
				{
					throw new InvalidOperationException("EndUpdate() called for unmatched BeginUpdate() call");
				}
			}
		}

		/// <summary>
		/// Gets the column at the specified point (if any).
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Perfectly obvious that is a co-ordinate")]
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Perfectly obvious that is a co-ordinate")]
		public ListViewXColumn GetColumnAt(int x, int y)
		{
			return _columns.FirstOrDefault(column => column.HeaderBounds.Contains(x, y));
		}

		/// <summary>
		/// Gets the "displayed" index of a particular element - where 0 is the top-most value
		/// on the control, regardless of scroll bar position. Returns -1 if the item is not displayed
		/// on screen.
		/// </summary>
		/// <param name="item">The item.</param>
		public int GetDisplayedIndex(ListViewXItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}

			int index = item.Index;
			if (index >= TopIndex && index <= (TopIndex + MaxFullItemsOnScreen))
			{
				return index - TopIndex;
			}

			return -1;
		}

		/// <summary>
		/// Gets the bounds of a particular column header.
		/// </summary>
		public Rectangle GetHeaderBounds(ListViewXColumn column)
		{
			if (column == null)
			{
				return Rectangle.Empty;
			}
			if (!column.Visible)
			{
				return Rectangle.Empty;
			}
			if (!_showHeaders)
			{
				return Rectangle.Empty;
			}
			int left = HeadersRectangle.Left;

			var visibleColumns = VisibleReorderedColumns;

			// Assumes each column's DisplayIndex counts only visible columns in displayed order.
			// The widths of the columns before it are summed to find its left edge.
			Trace.Assert(column.DisplayIndex < visibleColumns.Count);

			for (int i = 0; i < column.DisplayIndex; i++)
			{
				left += visibleColumns[i].Width;
			}

			Rectangle re = new Rectangle(left, HeadersRectangle.Top, column.Width, _headerHeight);
			re.Intersect(HeadersRectangle);
			return re;
		}

		/// <summary>
		/// Gets the item at the given point, or null if the point is in negative space.
		/// </summary>
		/// <param name="point">The point to evaluate.</param>
		public ListViewXItem GetItemAt(Point point)
		{
			return GetItemAt(point.X, point.Y);
		}

		/// <summary>
		/// Gets the item at the given point, or null if the point is in negative space.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "y", Justification = "Perfectly obvious that is a co-ordinate")]
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "x", Justification = "Perfectly obvious that is a co-ordinate")]
		public ListViewXItem GetItemAt(int x, int y)
		{
			ClientPointToItems(ref x, ref y);

			if (y < 0)
			{
				return null;
			}

			// Integer division maps the y offset to a row. Points below the last item return null.
			int index = y/_itemHeight + TopIndex;
			if (index < _items.Count)
			{
				return _items[index];
			}

			return null;
		}

		/// <summary>
		/// Gets the bounds of a particular item.
		/// </summary>
		public Rectangle GetItemBounds(ListViewXItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}
			int index = GetIndexWithScrollFactor(item);
			return new Rectangle(ItemsRectangle.Left, index*_itemHeight + ItemsRectangle.Top, ItemsRectangle.Width,
				_itemHeight);
		}

		/// <summary>
		/// Gets the index of the specified item in the Items collection.
		/// </summary>
		public int GetItemIndex(ListViewXItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}
			return _items.IndexOf(item);
		}

		/// <summary>
		/// Returns true if the given Index (i.e. a 0-based index, nothing to do with the DisplayIndex) is valid and
		/// in the visible range of items.
		/// </summary>
		/// <param name="index">The index of the item to check.</param>
		public bool IndexIsVisible(int index)
		{
			return index >= TopIndex && index <= TopIndex + MaxPartialItemsOnScreen;
		}

		/// <summary>
		/// Re-draws the ListViewX.
		/// </summary>
		public new void Invalidate()
		{
			// Suppressed while an update block is open, so a batch of changes repaints only once,
			// at EndUpdate.
			if (_beginUpdateCount > 0)
			{
				return;
			}
			base.Invalidate();
		}

		/// <summary>
		/// Re-draws the ListViewX.
		/// </summary>
		public new void Invalidate(Rectangle rect)
		{
			if (_beginUpdateCount > 0)
			{
				return;
			}
			base.Invalidate(rect);
		}

		/// <summary>
		/// Re-draws the specified item if it is visible.
		/// </summary>
		/// <param name="item">The item to be re-drawn</param>
		public void InvalidateItem(ListViewXItem item)
		{
			if (_beginUpdateCount > 0)
			{
				return;
			}

			if (item == null)
			{
				Invalidate();
				return;
			}

			if (item.IsVisible)
			{
				Invalidate(item.Bounds);
			}
		}

		/// <summary>
		/// Returns true if the given Item is valid and in the visible range of items.
		/// </summary>
		/// <param name="item">The item to check for visibility.</param>
		public bool ItemIsVisible(ListViewXItem item)
		{
			return (item != null && IndexIsVisible(item.Index));
		}

		/// <summary>
		/// Ensures that the item in question is currently visible, positioning it appropriately if needed.
		/// </summary>
		/// <param name="item">The item.</param>
		public void MakeItemVisible(ListViewXItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}

			// Computed before TopIndex is adjusted upward, so at most one of the two adjustments
			// applies.
			bool goDown = item.Index > (TopIndex + MaxFullItemsOnScreen);

			if (item.Index < TopIndex)
			{
				TopIndex = item.Index;
			}

			if (goDown)
			{
				// Puts the item on the bottom full row.
				TopIndex = item.Index - MaxFullItemsOnScreen;
			}
		}

		/// <summary>
		/// Resets the <see cref="DisabledForeColor">DisabledForeColor</see> property back to its default value.
		/// </summary>
		public void ResetDisabledForeColor()
		{
			_disabledForeColor = DisabledForeColorDefault;
		}

		public void SendMouseWheel(MouseEventArgs e)
		{
			if (e != null) {
				OnMouseWheel(e);
			}
		}

		/// <summary>
		/// Returns true if the <see cref="DisabledForeColor">DisabledForeColor</see> has been modified from its default value.
		/// </summary>
		public bool ShouldSerializeDisabledForeColor()
		{
			return !_disabledForeColor.Equals(DisabledForeColorDefault);
		}

		/// <summary>
		/// Sorts the list of items manually - this is not usually necessary.
		/// </summary>
		public void Sort()
		{
			_items.Sort();
		}

		#endregion

		#region Internally Visible Methods

		/// <summary>
		/// Gets the image at the given index in the ImageList, if it exists
		/// </summary>
		internal Image GetImageByIndex(int index)
		{
			// An ImageList indexer with an index that is out of range throws. It does not return
			// null.
			return _smallImages != null ? _smallImages.Images[index] : null;
		}

		/// <summary>
		/// Gets the image at the given key in the ImageList, if it exists
		/// </summary>
		internal Image GetImageByKey(string key)
		{
			return _smallImages != null ? _smallImages.Images[key] : null;
		}

		/// <summary>
		/// Performs actions required when an internal variable which affects the display/height of items
		/// or headers is changed.
		/// </summary>
		internal void OnHeightAffectingPropertyChanged()
		{
			_calculatedHeightsAreDirty = true;
			CalculateHeights();
			ReviewScrollBars();
		}

		/// <summary>
		/// Performs actions required when an the image list is modified.
		/// </summary>
		internal void OnImageListChanged()
		{
			foreach (ListViewXItem item in _items)
			{
				item.OnImageListChanged();
			}
			OnHeightAffectingPropertyChanged();
		}

		internal void OnItemFocusedChanging(bool newValue)
		{
			// Only one item may hold focus, so the current holder loses it first.
			if (newValue)
			{
				ListViewXItem focusedItem = FocusedItem;
				if (focusedItem != null)
				{
					focusedItem.Focused = false;
				}
			}
		}

		internal void OnItemHoveredChanged()
		{
			HoveredIndexChanged.Raise(this);
		}

		/// <summary>
		/// Called by items when the Hovered property is about to change.
		/// </summary>
		internal void OnItemHoveredChanging(bool newValue)
		{
			// Only one item may be hovered, so the others are cleared before this one becomes
			// hovered.
			if (newValue)
			{
				ClearHover(false);
			}
		}

		internal void OnItemSelectionChanged()
		{
			SelectedIndexChanged.Raise(this);
		}

		/// <summary>
		/// Called by items when the Selected property is about to change.
		/// </summary>
		internal void OnItemSelectionChanging(bool newValue)
		{
			// In single-select mode, selecting an item first clears the others, so at most one
			// item is ever selected.
			if (newValue && !MultiSelect)
			{
				ClearSelection();
			}
		}

		internal void OnSortNeeded()
		{
			_items.Sort();
			Invalidate();
		}

		internal void OnSortPropertyChanged(ListViewXColumn column)
		{
			// A column with its own comparer is not re-sorted here. Only columns using the default
			// comparison that are currently sort keys trigger a re-sort.
			if (column.Comparer == null)
			{
				if (column == _primarySortedColumn || column == _secondarySortedColumn)
				{
					_items.Sort();
				}
			}
		}

		#endregion

		#region Event-normalizing overrides

		/// <summary>
		/// Event fired when the control gains focus.
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{
			ListViewXItem focusedItem = FocusedItem;
			if (focusedItem != null)
			{
				focusedItem.Invalidate();
			}
			base.OnGotFocus(e);
		}

		/// <summary>
		/// Event fired when the control loses focus.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			ListViewXItem focusedItem = FocusedItem;
			if (focusedItem != null)
			{
				focusedItem.Invalidate();
			}
			base.OnLostFocus(e);
		}

		/// <summary>
		/// Event fired when the mouse is depressed on the control.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseDown(MouseEventArgs e)
		{
			ListViewXColumn column = GetColumnAt(e.X, e.Y);
			if (column != null)
			{
				// Clicking the column that already sorts the list flips the direction. Clicking a
				// different column makes it the primary sort column and starts in ascending order.
				bool skipSortOrderChange = (_primarySortedColumn == column);
				_primarySortedColumn = column;

				if (skipSortOrderChange)
				{
					_sortOrder = _sortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
				}
				else
				{
					_sortOrder = SortOrder.Ascending;
				}

				OnSortNeeded();
			}
			else
			{
				ListViewXItem item = GetItemAt(e.X, e.Y);
				if ((e.Button & MouseButtons.Left) > 0)
				{
					Focus();
					_mouseDownAt = e.Location;
					Size dragSize = SystemInformation.DragSize;
					// Builds the drag threshold box centred on the press point. Example: with a
					// DragSize of 4x4 and a press at (10,20), the box runs from (8,18) to (12,22).
					_dragBoxFromMouseDown = new Rectangle(new Point(e.X - dragSize.Width/2, e.Y - dragSize.Height/2), dragSize);
					if (item != null)
					{
						// Records the pressed item as already handled by this drag. Without this,
						// the first drag would toggle it a second time straight after the click
						// selected it.
						_itemsInBlockSelectionOperation.Add(item);
					}
				}
				bool shift = (ModifierKeys & Keys.Shift) > 0;
				bool ctrl = (ModifierKeys & Keys.Control) > 0;
				SelectInternal(shift, ctrl, false, item, false, e.Button == MouseButtons.Right);
			}
			base.OnMouseDown(e);
		}

		/// <summary>
		/// Event fired when the mouse cursor leaves the bounds of the control.
		/// </summary>
		protected override void OnMouseLeave(EventArgs e)
		{
			ClearHover(true);
			base.OnMouseLeave(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseMove(MouseEventArgs e)
		{
			_mouseCurrentPos = e.Location;

			ListViewXItem item = GetItemAt(_mouseCurrentPos);

			if (item == null || item.Enabled == false)
			{
				ListViewXItem current = HoveredItem;
				if (current != null)
				{
					current.HoveredInternal = false;
				}
			}
			else
			{
				item.OnHovered(_mouseCurrentPos);
			}

			// The drag only starts once the mouse leaves a box of SystemInformation.DragSize
			// centred on the press point. This stops small jitters during a click from starting a
			// rectangle selection.
			if (_dragBoxFromMouseDown.HasValue)
			{
				if (!_dragBoxFromMouseDown.Value.Contains(e.X, e.Y))
				{
					_dragStartAt = _mouseDownAt;
				}
			}

			// Drag selection. An item that enters the rectangle has its selection toggled once and
			// is recorded. When it leaves, it is deselected without Ctrl, or toggled back with
			// Ctrl, and then forgotten so that it can toggle again if it re-enters.
			if (SelectionRect.HasValue)
			{
				Rectangle sel = SelectionRect.Value;

				bool ctrlMod = (ModifierKeys & Keys.Control) > 0;

				foreach (var item1 in _items)
				{
					if (item1.Bounds.IntersectsWith(sel))
					{
						if (_itemsInBlockSelectionOperation.IndexOf(item1) == -1)
						{
							_itemsInBlockSelectionOperation.Add(item1);
							item1.Selected = !item1.Selected;
						}
					}
					else
					{
						if (!ctrlMod)
						{
							item1.Selected = false;
						}
						else if (_itemsInBlockSelectionOperation.IndexOf(item1) != -1)
						{
							item1.Selected = !item1.Selected;
						}
						_itemsInBlockSelectionOperation.Remove(item1);
					}
				}

				Invalidate();
			}

			base.OnMouseMove(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseUp(MouseEventArgs e)
		{
			// A left release ends any drag. The rectangle is repainted away only if one was
			// actually showing.
			if ((e.Button & MouseButtons.Left) > 0)
			{
				bool needInvalidate = SelectionRect.HasValue;
				_mouseDownAt = null;
				_dragBoxFromMouseDown = null;
				_dragStartAt = null;
				_itemsInBlockSelectionOperation.Clear();
				if (needInvalidate)
				{
					Invalidate();
				}
			}
			base.OnMouseUp(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#")]
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			// Each wheel notch (Delta 120) scrolls three rows. The division is integer division,
			// so a partial delta below 120 scrolls nothing. The TopIndex setter already caps the
			// value, so the checks that follow only apply a further limit of Count - 1.
			TopIndex -= e.Delta/120*3;
			if (TopIndex < 0)
			{
				TopIndex = 0;
			}
			if (TopIndex >= _items.Count - 1)
			{
				TopIndex = _items.Count - 1;
			}
			if (e.Delta != 0)
			{
				Invalidate();
			}
			base.OnMouseWheel(e);
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
		protected override void OnPaint(PaintEventArgs e)
		{
			// The quality settings are applied before CalculateHeights and the drawing that
			// follows, so both use the same settings.
			e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
			e.Graphics.CompositingQuality = CompositingQuality.HighQuality;
			CalculateHeights();
			DoPaint(e.Graphics, e.ClipRectangle);
			base.OnPaint(e);
		}

		protected override void OnResize(EventArgs e)
		{
			DoLayout();
			base.OnResize(e);
		}

		/// <summary>
		/// Ctrl and Shift are removed from keyData before matching, so the same arrow and page keys
		/// work with any modifier combination. Keys that are handled return true so the form does
		/// not also process them.
		/// </summary>
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			bool ctrl = false;
			if ((keyData & Keys.Control) > 0)
			{
				ctrl = true;
				keyData &= ~Keys.Control;
			}
			bool shift = false;
			if ((keyData & Keys.Shift) > 0)
			{
				shift = true;
				keyData &= ~Keys.Shift;
			}

			bool rightArrow = keyData == Keys.Down;
			bool leftArrow = keyData == Keys.Up;
			bool pageDown = keyData == Keys.Next;
			bool pageUp = keyData == Keys.Prior;
			bool space = keyData == Keys.Space;

			if (rightArrow || leftArrow || pageDown || pageUp || space)
			{
				// The starting point is the focused item, then the selected item, then the top
				// visible row. If the list is empty, nothing happens but the key is still
				// consumed.
				ListViewXItem newItem = FocusedItem ?? SelectedItem;
				if (newItem == null)
				{
					newItem = TopIndex < _items.Count && TopIndex >= 0 ? _items[TopIndex] : null;
				}
				if (newItem != null)
				{
					int index = newItem.Index;

					// Page Down first jumps to the bottom visible row. If the item is already
					// there (pageDn is 0), it moves a full page instead. Page Up works the same
					// way with the top row.
					int pageDn = MaxFullItemsOnScreen - newItem.DisplayedIndex;
					int pageUpN = newItem.DisplayedIndex;

					if (rightArrow)
					{
						index = FindNearestSelectableIndex(index, 1);
					}
					if (leftArrow)
					{
						index = FindNearestSelectableIndex(index, -1);
					}
					if (pageDown)
					{
						index = FindNearestSelectableIndex(index, pageDn > 0 ? pageDn : MaxFullItemsOnScreen);
					}
					if (pageUp)
					{
						index = FindNearestSelectableIndex(index, -(pageUpN > 0 ? pageUpN : MaxFullItemsOnScreen));
					}

					// FindNearestSelectableIndex returns -1 when there is no enabled item in that
					// direction. Clamping keeps the index inside the items so _items[index] cannot
					// go out of range.
					if (index < 0)
					{
						index = 0;
					}

					if (index >= _items.Count)
					{
						index = _items.Count - 1;
					}

					SelectInternal(shift, ctrl, space, _items[index], true, false);
				}
				return true;
			}

			return base.ProcessCmdKey(ref msg, keyData);
		}

		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "qlg", Justification = "String is a height test string")]
		[SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "System.Windows.Forms.TextRenderer.MeasureText(System.String,System.Drawing.Font)", Justification = "String is a height test string")]
		private void CalculateHeights()
		{
			// Measurements are cached. Only OnHeightAffectingPropertyChanged marks them dirty, so
			// a later Font change on its own is not picked up here.
			if (!_calculatedHeightsAreDirty)
			{
				return;
			}

			// A sample string with both ascenders and descenders sets the row height. Padding and
			// the image height are then added to that text height.
			_itemHeight = TextRenderer.MeasureText(TestText, Font).Height;
			_innerItemHeight = _itemHeight;

			if (_smallImages != null)
			{
				_itemHeight = Math.Max(_itemHeight, _smallImages.ImageSize.Height);
			}

			_itemHeight += ItemPadding.Vertical;

			// Concatenating 0 keeps Max from throwing when no column is visible, so the header
			// then holds padding only.
			int headerTextHeight = (from column in Columns
									where column.Visible
									select TextRenderer.MeasureText(TestText, column.Font).Height).Concat(new[] { 0 }).Max();

			_headerHeight = headerTextHeight + HeaderPadding.Vertical;

			_calculatedHeightsAreDirty = false;
			Invalidate();
		}

		/// <summary>
		/// Ensures that the given top index is a valid number based on the sizing properties of the control.
		/// </summary>
		/// <param name="topIndex">The top index to be checked for sanity.</param>
		private int CapTopIndex(int topIndex)
		{
			// Clamps the top index into 0 to Count - MaxPartialItemsOnScreen, with a floor of 0.
			// Example: with 50 items and 10 rows in view (partial rows included), the top index
			// can be at most 40.
			if (topIndex < 0)
			{
				topIndex = 0;
			}
			int topIndexMax = Math.Max(0, _items.Count - MaxPartialItemsOnScreen);
			return topIndex <= topIndexMax ? topIndex : topIndexMax;
		}

		private void ClearHover(bool fromMouseOut)
		{
			foreach (ListViewXItem item in _items)
			{
				item.OnUnHovered(fromMouseOut);
			}
		}

		private void ClearSelection()
		{
			foreach (ListViewXItem item in SelectedItems)
			{
				item.Selected = false;
			}
		}

		/// <summary>
		/// Converts a point from client space to items relative space.
		/// </summary>
		private void ClientPointToItems(ref int x, ref int y)
		{
			// Undoes the control padding, the item padding and, when headers are shown, the header
			// band. Scroll position is applied later by the caller through TopIndex.
			int newX = -Padding.Left;
			int newY = -Padding.Top;

			newY -= _itemsPadding.Top; // not affected by scroll bar
			if (_showHeaders)
			{
				newY -= _headerHeight; //not affected by scroll bar
				newY -= _headersPadding.Vertical; // not affected by scroll bar
			}

			x += newX;
			y += newY;
		}

		#region Messages

		private void ColumnsAdded(object sender, AddedEventArgs<ListViewXColumn> e)
		{
			e.Item.ListView = this;
			OnHeightAffectingPropertyChanged();
			DoLayout();
		}

		private void ColumnsCleared(object sender, EventArgs e)
		{
			OnHeightAffectingPropertyChanged();
			DoLayout();
		}

		private void ColumnsClearing(object sender, EventArgs e)
		{
			foreach (ListViewXColumn col in _columns)
			{
				col.ListView = null;
			}
		}

		private void ColumnsRemoved(object sender, RemovedEventArgs<ListViewXColumn> e)
		{
			e.Item.ListView = null;
			// Clears the primary sort column if it is removed and re-sorts without it. The
			// secondary sort column is not checked here.
			if (_primarySortedColumn == e.Item)
			{
				_primarySortedColumn = null;
				OnSortNeeded();
			}
			OnHeightAffectingPropertyChanged();
			DoLayout();
		}

		private void DoLayout()
		{
			ReviewScrollBars();
			ReviewTopIndex();
		}

		/// <summary>
		/// Paints the headers, the visible items and the selection rectangle.
		/// </summary>
		private void DoPaint(Graphics g, Rectangle clipRect)
		{
			if (_showHeaders)
			{
				if (HeadersRectangle.IntersectsWith(clipRect))
				{
					if (HeadersRectangle.Area() > 0)
					{
						// paint the header backdrop if it's defined
						if (_headersBackColour.A != 0)
						{
							using (Brush myBrush = new LinearGradientBrush(HeadersRectangle, _headersBackColour,
								_headersBackColour.Darken(128), LinearGradientMode.Vertical))
							{
								using (Pen borderPen = new Pen(myBrush))
								{
									g.RenderRoundedRect(HeadersRectangle, borderPen, myBrush, true, true); // background box
								}
							}
						}

						// paint column headers
						int left = HeadersRectangle.Left;
						ReadOnlyCollection<ListViewXColumn> columns = VisibleReorderedColumns;
						foreach (ListViewXColumn column in columns)
						{
							// The last visible column gets no separator, so no line is drawn at
							// the right edge of the headers.
							if (column.DisplayIndex != columns.Count - 1 && column.ShowSeperator)
							{
								using (Pen pen = new Pen(Color.White))
								{
									g.DrawLine(pen, left + column.Width, HeadersRectangle.Top + 2, left + column.Width,
										HeadersRectangle.Bottom - 2);
								}
							}

							Rectangle colRect = new Rectangle(left, HeadersRectangle.Top, column.Width, _headerHeight);
							colRect.Intersect(HeadersRectangle);

							column.Paint(g, colRect);

							left += column.Width;
						}
					}
				}
			}

			// paint the items
			if (ItemsRectangle.Area() > 0)
			{
				if (ItemsRectangle.IntersectsWith(clipRect))
				{
					// Paints only the rows in view plus one more partial row, which keeps painting
					// cost independent of the item count.
					for (int index = TopIndex; index <= Math.Min(_items.Count - 1, (TopIndex + MaxPartialItemsOnScreen)); index++)
					{
						_items[index].Paint(g, clipRect, _innerItemHeight);
					}
				}
			}

			if (SelectionRect.HasValue)
			{
				if (SelectionRect.Value.Area() > 0)
				{
					using (Brush b = new SolidBrush(Color.FromArgb(128, SelectionColourInternal)))
					{
						g.FillRectangle(b, SelectionRect.Value);
					}

					using (Pen p = new Pen(SelectionColourInternal.Darken(40)))
					{
						g.DrawRectangle(p, SelectionRect.Value);
					}
				}
			}
		}

		/// <summary>
		/// Steps qty rows from baseIndex, then searches toward the first (qty &lt; 0) or the last
		/// (qty &gt;= 0) enabled item, stopping at the nearest enabled one. Returns -1 if there is
		/// none. Example: from index 5 with qty -3 it starts at 2 and walks down, never going below
		/// the first enabled index.
		/// </summary>
		private int FindNearestSelectableIndex(int baseIndex, int qty)
		{
			baseIndex += qty;
			if (qty < 0)
			{
				// Search up the stack
				ListViewXItem firstSelectableItem = FirstSelectableItem;
				if (firstSelectableItem != null)
				{
					int firstSelectableIndex = firstSelectableItem.Index;
					for (int i = Math.Max(baseIndex, firstSelectableIndex); i >= firstSelectableItem.Index; i--)
					{
						if (_items[i].Enabled)
						{
							return i;
						}
					}
				}
				return -1;
			}

			ListViewXItem lastSelectableItem = LastSelectableItem;
			if (lastSelectableItem != null)
			{
				int lastSelectableIndex = lastSelectableItem.Index;
				for (int i = Math.Min(baseIndex, lastSelectableIndex); i <= lastSelectableIndex; i++)
				{
					if (_items[i].Enabled)
					{
						return i;
					}
				}
			}
			return -1;
		}

		private int GetIndexWithScrollFactor(ListViewXItem item)
		{
			return item.Index - TopIndex;
		}

		private void ItemsAdded(object sender, AddedEventArgs<ListViewXItem> e)
		{
			// manage selection of new items
			if (e.Item.Selected && !MultiSelect)
			{
				ClearSelection();
				e.Item.Selected = true;
			}

			ReviewScrollBars();

			// Repaints only when the new or removed index falls at or above the bottom of the
			// view. Changes further down do not move any visible row.
			if (e.Index <= TopIndex + MaxPartialItemsOnScreen)
			{
				// Invalidate the control so the new item shows immediately
				Invalidate();
			}
		}

		private void ItemsAdding(object sender, AddingEventArgs<ListViewXItem> e)
		{
			e.Item.ListView = this;
			ListViewXItem item = e.Item;
			// Gives each added item the next sequence number (first item gets 1). The default
			// comparer uses this as its last tiebreak, so items that compare equal keep the order
			// in which they were added.
			_lastItemSeqNumber = item.SeqNumber = _lastItemSeqNumber + 1;
		}

		private void ItemsCleared(object sender, EventArgs e)
		{
			_selectionCentreItem = null;
			ReviewScrollBars();
		}

		private void ItemsClearing(object sender, EventArgs e)
		{
			foreach (ListViewXItem item in _items)
			{
				item.ListView = null;
			}
		}

		private void ItemsRemoved(object sender, RemovedEventArgs<ListViewXItem> e)
		{
			if (e.Item.Selected)
			{
				// The removed item's Selected property no longer changes, so the event is raised
				// directly here.
				SelectedIndexChanged.Raise(this);
			}
			if (e.OldIndex <= TopIndex + MaxPartialItemsOnScreen)
			{
				// Invalidate the control so the removed item disappears immediately
				Invalidate();
			}
			// Drops the Shift anchor when its item leaves, so a later range starts from index 0
			// instead of from a detached item.
			if (e.Item == _selectionCentreItem)
			{
				_selectionCentreItem = null;
			}
			e.Item.ListView = null;

			ReviewScrollBars();
		}

		private void ItemsSorted(object sender, EventArgs e)
		{
			Invalidate();
		}

		/// <summary>
		/// Does nothing inside BeginUpdate/EndUpdate. EndUpdate calls this again when the count
		/// drops back to zero. The bar stays enabled while the list is scrolled down, even if every
		/// item would now fit.
		/// </summary>
		private void ReviewScrollBars()
		{
			if (_beginUpdateCount > 0)
			{
				return;
			}
			int maxVisibleItems = MaxPartialItemsOnScreen;
			// Enabling or disabling the bar changes ClientRectangle width, because the custom
			// ClientRectangle subtracts the bar only while it is enabled.
			_vScrollBar.Visible = _vScrollBar.Enabled = (maxVisibleItems < _items.Count || TopIndex > 0);
			_vScrollBar.Minimum = 0;
			_vScrollBar.Maximum = _items.Count;
			_vScrollBar.LargeChange = maxVisibleItems + 1;
			// Integer division, so when fewer than five rows fit, SmallChange is 0.
			_vScrollBar.SmallChange = maxVisibleItems/5;
			_vScrollBar.Value = TopIndex;
		}

		private void ReviewTopIndex()
		{
			TopIndex = CapTopIndex(TopIndex);
		}

		/// <summary>
		/// Central selection logic shared by mouse and keyboard. The order of branches matters:
		/// single-select wins first, then Ctrl toggles, then Shift selects a range, then
		/// right-click keeps an existing selection, and otherwise the click selects one item only.
		/// </summary>
		private void SelectInternal(bool shift, bool ctrl, bool space, ListViewXItem newItem, bool fromKeyboard, bool fromRmb)
		{
			// The anchor for Shift ranges moves only on non-Shift actions. Repeated Shift presses
			// or clicks therefore extend the range from the same starting item.
			if (!shift)
			{
				_selectionCentreItem = newItem;
			}

			if (newItem != null)
			{
				// Moves focus to the new item when a modifier is held or some item already has
				// focus. Space toggles selection here, before the mode handling below runs.
				if (ctrl | shift || FocusedItem != null)
				{
					// explicitly re-hilight an item with focus if we've reclicked on it
					newItem.Focused = true;
					if (space)
					{
						newItem.Selected = !newItem.Selected;
					}
				}
			}

			// Handle selection modes (single-select vs multi-select etc)
			if (!MultiSelect)
			{
				if (newItem == null)
				{
					if (SelectedItem != null)
					{
						SelectedItem.Selected = false;
					}
				}
				else
				{
					newItem.Selected = true;
				}
			}
			else if (ctrl)
			{
				// Keyboard moves with Ctrl change focus only. Only a Ctrl+click toggles the item's
				// selection.
				if (!fromKeyboard)
				{
					if (newItem != null)
					{
						newItem.Selected = !newItem.Selected;
					}
				}
			}
			else if (shift)
			{
				if (newItem != null)
				{
					// With no anchor, the range starts at index 0. Example: anchor at 7 and
					// Shift+click at 3 selects items 3 to 7 inclusive, after first clearing any
					// other selection.
					int j = _selectionCentreItem != null ? _selectionCentreItem.Index : 0;
					int k = newItem.Index;
					ClearSelection();
					if (j < k)
					{
						for (int i = j; i <= k; i++)
						{
							_items[i].Selected = true;
						}
					}
					else
					{
						for (int i = j; i >= k; i--)
						{
							_items[i].Selected = true;
						}
					}
				}
			}
			else if (fromRmb)
			{
				// Only change selection if the clicked item isn't already selected in RMB mode
				if (newItem == null || !newItem.Selected)
				{
					ClearSelection();
					if (newItem != null)
					{
						newItem.Selected = true;
					}
				}
			}
			else
			{
				ClearSelection();
				if (newItem != null)
				{
					newItem.Selected = true;
				}
			}

			if (newItem != null)
			{
				newItem.MakeVisible();
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "ScrollEventArgs is never null according to R#")]
		private void VScrollBarScroll(object sender, ScrollEventArgs e)
		{
			// The setter clamps the value, so dragging the bar to its Maximum (the item count)
			// cannot scroll past the last page.
			TopIndex = e.NewValue;
			Invalidate();
		}

		#endregion

		#endregion

		#region Nested type: InternalDefaultComparer

		private class InternalDefaultComparer : IComparer<ListViewXItem>
		{
			/// <summary>
			/// Orders items for the sorted list. Nulls sort after non-null items. SortOrder.None
			/// returns 0 for every pair, so the items are treated as all equal. Ties on the sort
			/// columns fall back to SeqNumber, which keeps insertion order as a stable tiebreak,
			/// and Descending reverses the whole result, tiebreak included.
			/// </summary>
			public int Compare(ListViewXItem x, ListViewXItem y)
			{
				if (x == null)
				{
					return y == null ? 0 : 1;
				}
				if (y == null)
				{
					return 1;
				}

				// The sort settings are read from x's owning list, so both items must already have
				// ListView set. ItemsAdding sets it before the item is inserted.
				ListViewX listView = x.ListView;

				if (listView._sortOrder == SortOrder.None)
				{
					return 0;
				}

				int cmpResult = 0;

				// Fall back onto the default comparer if we don't have sort column configured
				if (listView._primarySortedColumn == null && listView._secondarySortedColumn == null)
				{
					cmpResult = x.SeqNumber.CompareTo(y.SeqNumber);
				}
				else
				{
					if (listView._primarySortedColumn != null)
					{
						cmpResult = listView._primarySortedColumn.CompareItems(x, y);
					}

					if (cmpResult == 0 && listView._secondarySortedColumn != null)
					{
						cmpResult = listView._secondarySortedColumn.CompareItems(x, y);
					}

					if (cmpResult == 0)
					{
						cmpResult = x.SeqNumber.CompareTo(y.SeqNumber);
					}
				}

				if (listView._sortOrder == SortOrder.Descending)
				{
					return -cmpResult;
				}

				return cmpResult;
			}
		}

		#endregion
	}
}
