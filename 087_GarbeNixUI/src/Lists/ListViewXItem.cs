namespace GarbeNix.UI.Lists
{
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Common.Collections.Generic;
using Common.Helper;
using Helper;
	/// <summary>
/// Describes an item in the <see cref="ListViewX"/> control.
/// </summary>
public class ListViewXItem
{
	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXItem" /> class.
	/// </summary>
	public ListViewXItem()
	{
		// Sub-item events keep each sub-item's back-reference to its owning item correct. Painting
		// and bounds depend on that reference.
		_subItems.Added += SubItemsAdded;
		_subItems.Removed += SubItemsRemoved;
		_subItems.Clearing += SubItemsClearing;
		_subItems.Cleared += SubItemsCleared;
	}

	#region Properties

	/// <summary>
	/// Gets a value indicating whether this <see cref="ListViewXItem"/> has been added to a <see
	/// cref="ListViewX"/>.
	/// </summary>
	/// <value>
	/// <c>true</c> if this item has been added to a list view control, <c>false</c> otherwise.
	/// </value>
	public bool AddedToList
	{
		get
		{
			return ListView != null;
		}
	}

	/// <summary>
	/// Gets or sets the back-colour of this item.
	/// </summary>
	/// <value>
	/// The background colour to use to display this item, or <c>null</c> to use no colour (i.e.
	/// transparent).
	/// </value>
	/// <remarks>
	/// Changing the value of this property will cause <see cref="Invalidate"/> to be called
	/// internally.
	/// </remarks>
	/// <threadsafety static="true" instance="false"/>
	/// <example>
	/// This example shows a yellow background colour:
	/// <code lang="CS">
	/// item.BackColor = Color.Yellow;
	/// </code>
	/// </example>
	public Color? BackColor
	{
		get
		{
			return _backColor;
		}

		set
		{
			_backColor = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets the bounds of this item.
	/// </summary>
	/// <value>
	/// The bounds of this item, in client coordinates.
	/// </value>
	public Rectangle Bounds
	{
		get
		{
			AssertListView();
			return ListView.GetItemBounds(this);
		}
	}

	/// <summary>
	/// Gets the displayed index of the item.
	/// </summary>
	/// <value>
	/// The displayed index of the item as a value from 0 to list.Count-1 inclusive.
	/// </value>
	/// <remarks>
	/// <para>
	/// Unlike the <see cref="Index"/> property, this value accounts for the sorting order, so is
	/// the index the user actually sees.
	/// </para>
	/// </remarks>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the property is accessed but the item is not added to a <see cref="ListViewX"/>.
	/// </exception>
	public int DisplayedIndex
	{
		get
		{
			AssertListView();
			return ListView.GetDisplayedIndex(this);
		}
	}

	/// <summary>
	/// Gets or sets a value indicating whether the item is enabled.
	/// </summary>
	/// <value>
	/// If <c>true</c>, this item is enabled and interactions with it are allowed.
	/// </value>
	/// <remarks>
	/// When this item is not enabled, the properties <see cref="ListViewX.DisabledBackColor"/> and
	/// <see cref="ListViewX.DisabledForeColor"/> will be applied to this item to affect the control's
	/// appearance.
	/// </remarks>
	public bool Enabled
	{
		get
		{
			return _enabled;
		}

		set
		{
			if (_enabled != value)
			{
				_enabled = value;
				OnEnabledChanged(value);
				Invalidate();
			}
		}
	}

	/// <summary>
	/// Gets or sets a value indicating whether the item contains the focus.
	/// </summary>
	/// <value>
	/// If true, this item contains the focus for keyboard selections. If false, it does not.
	/// </value>
	public bool Focused
	{
		get
		{
			return _focused;
		}

		set
		{
			// Focus can always be removed, but only an enabled item can gain it. Setting true on a
			// disabled item is ignored without error.
			if ((_focused != value) && (!value || _enabled))
			{
				// The list is told before the value changes, so it can clear focus from the
				// previously focused item while this one is still unfocused.
				OnFocusedChanging(value);
				_focused = value;
				Invalidate();
			}
		}
	}

	/// <summary>
	/// Gets the font to use to draw this item.
	/// </summary>
	/// <value>
	/// This property is always identical to the value of the <see cref="Control.Font"/>
	/// property of the view control containing this item.
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when accessed but the item is not added to a <see cref="ListViewX"/> control.
	/// </exception>
	public Font Font
	{
		get
		{
			AssertListView();
			return ListView.Font;
		}
	}

	/// <summary>
	/// Gets the fore-colour to use to draw this item.
	/// </summary>
	/// <value>
	/// This property is always identical to the value of the <see cref="Control.ForeColor"/>
	/// property of the view control containing this item. Unless this item is disabled, in which
	/// case it is a non-adjustable colour.
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when accessed but the item is not added to a <see cref="ListViewX"/> control.
	/// </exception>
	public Color ForeColor
	{
		get
		{
			AssertListView();
			// A disabled item always uses the list's disabled fore-colour, whatever the control's
			// ForeColor is.
			return _enabled ? ListView.ForeColor : ListView.DisabledForeColor;
		}
	}

	/// <summary>
	/// Gets a value indicating whether this item is hovered.
	/// </summary>
	/// <value>
	/// <c>true</c> if this item is currently hovered; otherwise, <c>false</c>.
	/// </value>
	/// <remarks>
	/// <para>
	/// This property is not the same as the <see cref="IsVisible"/> property or any other
	/// property which in any way involved visibility.
	/// </para>
	/// <para>
	/// This property actually refers to whether the mouse is hovering over the item, which <b>may
	/// be <c>false</c> even though the mouse is within the item's display</b>. This can happen
	/// if the mouse had entered the item's bounds while the item had <see cref="Enabled"/>
	/// equal to <c>false</c> and <see
	/// cref="ListViewX.DisabledItemsCanBecomeHovered"/> set to <b>false</b>. When <see
	/// cref="Enabled"/> becomes true, this property would not become true at the same time, or
	/// until the mouse is re-placed within the item.
	/// </para>
	/// <para>
	/// Obviously, this change in behaviour only occurs when <see
	/// cref="ListViewX.DisabledItemsCanBecomeHovered"/> is false, but it's an important thing to
	/// know nonetheless.
	/// </para>
	/// </remarks>
	/// <seealso cref="IsVisible"/>
	public bool Hovered
	{
		get;
		private set;
	}

	/// <summary>
	/// Gets the index of this item in the list.
	/// </summary>
	/// <value>
	/// The value of this property is the zero-based index within the list.
	/// </value>
	/// <seealso cref="DisplayedIndex"/>
	/// <threadsafety static="true" instance="false"/>
	public int Index
	{
		get
		{
			AssertListView();
			return ListView.GetItemIndex(this);
		}
	}

	/// <summary>
	/// Gets a value indicating the visibility of the item.
	/// </summary>
	/// <value>
	/// If <c>true</c>, this item is visible in its <see cref="ListView"/>. If false, it is not.
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the value of this property is about to be retrieved but the item is not added to
	/// a <see cref="ListView"/>.
	/// </exception>
	public bool IsVisible
	{
		get
		{
			AssertListView();
			return ListView.ItemIsVisible(this);
		}
	}

	/// <summary>
	/// Gets the padding added to the bounds of the item.
	/// </summary>
	/// <value>
	/// The value of this property is identical to the owning view control's <see
	/// cref="ListViewX.ItemPadding"/> property.
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when accessed but the item is not added to a <see cref="ListViewX"/> control.
	/// </exception>
	public Padding Padding
	{
		get
		{
			AssertListView();
			return ListView.ItemPadding;
		}
	}

	/// <summary>
	/// Gets or sets a value indicating the selected state of the item.
	/// </summary>
	/// <value>
	/// If true, this item is selected. If false, it is not.
	/// </value>
	public bool Selected
	{
		get
		{
			return _selected;
		}

		set
		{
			// Selection follows the same rule as focus: it can always be cleared, but only an
			// enabled item can be selected.
			if ((_selected != value) && (!value || _enabled))
			{
				// The order is notify-before, store, notify-after. OnSelectionChanged drops
				// sub-item image caches because images are drawn differently when not selected.
				OnSelectedChanging(value);
				_selected = value;
				OnSelectionChanged();
				Invalidate();
			}
		}
	}

	/// <summary>
	/// Returns the <see cref="ListViewXSubItemCollection"/> contained in this item.
	/// </summary>
	/// <value>
	/// This property never returns null; a default-constructed instance of <see
	/// cref="ListViewXSubItemCollection"/> is returned in case no sub-items are present.
	/// </value>
	[SuppressMessage("Microsoft.Naming",
		"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItems",
		Justification="Changing this to 'Subitems' would reduce clarity.")]
	public EventableCollection<ListViewXSubItem> SubItems
	{
		get
		{
			return _subItems;
		}
	}

	/// <summary>
	/// Gets or sets the tag associated with the item.
	/// </summary>
	/// <value>
	/// This member, like the <c>Tag</c> property on most other Windows controls, can be used to
	/// associate any object with this list item. You may use this property to retrieve (for
	/// example) the user object the item represents from within your event handlers.
	/// </value>
	public object Tag
	{
		get;
		set;
	}

	#endregion Properties

	#region Internal Properties

	internal Graphics Graphics
	{
		get
		{
			AssertListView();
			return ListView.Graphics;
		}
	}

	/// <summary>
	/// Gets or sets a value indicating whether this item is hovered.
	/// </summary>
	/// <value>
	/// <c>true</c> if this item is currently hovered; otherwise, <c>false</c>.
	/// </value>
	internal bool HoveredInternal
	{
		get
		{
			return Hovered;
		}

		set
		{
			// Hover follows the same enabled rule as focus and selection. This is why Hovered can
			// stay false while the mouse is over an item that was disabled when the mouse entered.
			if ((Hovered != value) && (!value || _enabled))
			{
				OnHoveredChanging(value);
				Hovered = value;
				OnHoveredChanged();
				Invalidate();
			}
		}
	}

	internal ListViewX ListView { get; set; }

	internal long SeqNumber { get; set; }

	internal ReadOnlyCollection<ListViewXColumn> VisibleReorderedColumns
	{
		get
		{
			AssertListView();
			return ListView.VisibleReorderedColumns;
		}
	}

	#endregion Internal Properties

	#region Public Methods

	/// <summary>
	/// Returns the <see cref="ListViewXColumn"/> instance that underlies the <see
	/// cref="ListViewXSubItem"/> passed into the method.
	/// </summary>
	/// <param name="subItem">
	/// A <see cref="ListViewXSubItem"/> that is contained in this item.
	/// </param>
	/// <returns>
	/// The <see cref="ListViewXColumn"/> instance that underlies <paramref name="subItem"/>; or
	/// <c>null</c> if the collection has fewer columns than <paramref name="subItem"/>.
	/// </returns>
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItem",
		Justification="Changing this to 'Subitem' would reduce clarity.")]
	[SuppressMessage("Microsoft.Naming",
		"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="subItem",
		Justification="Changing this to 'subitem' would reduce clarity.")]
	public ListViewXColumn ColumnForSubItem(ListViewXSubItem subItem)
	{
		AssertListView();
		var index = _subItems.IndexOf(subItem);
		// The sub-item must belong to this item. A foreign sub-item fails the assertion and still
		// returns null or a column depending on the index of -1.
		Trace.Assert(index >= 0);
		// Sub-items beyond the column count have no column and get null. Callers that index the
		// visible columns with that result get -1.
		if (index < ListView.Columns.Count)
		{
			return ListView.Columns[index];
		}

		return null;
	}

	/// <summary>
	/// Returns the absolute horizontal width that is available for the cell represented by the
	/// specified <see cref="ListViewXSubItem"/>.
	/// </summary>
	/// <param name="subItem">
	/// A <see cref="ListViewXSubItem"/> that is contained in this list view. Must not be null.
	/// </param>
	/// <returns>
	/// The horizontal width in pixels for the sub-item that has an active <see
	/// cref="ListViewXColumn"/>. This takes into account whether any more columns have been placed
	/// after the column associated with the cell. If there are no columns after the cell,
	/// <see cref="ListViewXSubItem.CanOverflowToOtherColumns"/> is true, and there are no
	/// columns present with sub-items in this item, this method returns the width from the
	/// corresponding column to the end of the client width of the list view control. Otherwise,
	/// it returns the width from the corresponding column to the end of the next column which has a
	/// sub-item with a non-empty <see cref="ListViewXSubItem.Text"/> property.
	/// </returns>
	/// <threadsafety static="true" instance="false"/>
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItem",
		Justification="Changing this to 'Subitem' would reduce clarity.")]
	[SuppressMessage("Microsoft.Naming",
		"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="subItem",
		Justification="Changing this to 'subitem' would reduce clarity.")]
	public int GetSubItemWidth(ListViewXSubItem subItem)
	{
		AssertListView();
		return GetSubItemWidth(subItem, ListView.VisibleReorderedColumns);
	}

	/// <summary>
	/// Causes this item to be re-rendered.
	/// </summary>
	/// <remarks>
	/// You can call this method to cause a redraw on this item's client rectangle. In general you
	/// should avoid doing this because most public members of this class and its container,
	/// <see cref="ListViewX"/>, will automatically request a redraw. Redraws
	/// are full updates and as such should be kept as a last resort.
	/// </remarks>
	/// <seealso cref="InvalidateSubItem"/>
	/// <seealso cref="InvalidateSubItemImage"/>
	/// <threadsafety static="true" instance="false"/>
	public void Invalidate()
	{
		if (ListView != null)
		{
			// Bounds asks the list for the item's rectangle. The null check above keeps this from
			// throwing for items not in a list.
			Invalidate(Bounds);
		}
	}

	/// <summary>
	/// Causes the portion of this item allocated to the specified sub-item to be re-rendered.
	/// </summary>
	/// <param name="subItem">
	/// A <see cref="ListViewXSubItem"/> which is contained in this item and for which to
	/// request a partial- or whole-item update for.
	/// </param>
	/// <threadsafety static="true" instance="false"/>
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItem",
		Justification="Changing this to 'Subitem' would reduce clarity.")]
	[SuppressMessage("Microsoft.Naming",
		"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="subItem",
		Justification="Changing this to 'subitem' would reduce clarity.")]
	public void InvalidateSubItem(ListViewXSubItem subItem)
	{
		if ((ListView != null) && (subItem != null))
		{
			Invalidate(subItem.Bounds);
		}
	}

	/// <summary>
	/// Causes the portion of this item allocated to the image for the specified sub-item to be
	/// re-rendered.
	/// </summary>
	/// <param name="subItem">
	/// A <see cref="ListViewXSubItem"/> which is contained in this item and for which to request
	/// a partial- or whole-item update for.
	/// </param>
	/// <threadsafety static="true" instance="false"/>
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItem",
		Justification="Changing this to 'Subitem' would reduce clarity.")]
	[SuppressMessage("Microsoft.Naming",
		"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="subItem",
		Justification="Changing this to 'subitem' would reduce clarity.")]
	public void InvalidateSubItemImage(ListViewXSubItem subItem)
	{
		if ((ListView != null) && (subItem != null))
		{
			Invalidate(subItem.ImageBounds);
		}
	}

	/// <summary>
	/// Ensures that the item is visible by scrolling the view control it is added to (if
	/// applicable).
	/// </summary>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the item is not added to a view control.
	/// </exception>
	/// <threadsafety static="true" instance="false"/>
	public void MakeVisible()
	{
		AssertListView();
		ListView.MakeItemVisible(this);
	}

	/// <summary>
	/// Removes this item from its containing list, if its <see cref="AddedToList"/> property
	/// is <c>true</c>.
	/// </summary>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the value of this property is about to be retrieved but the item is not added to
	/// a <see cref="ListViewX"/>.
	/// </exception>
	/// <threadsafety static="true" instance="false"/>
	public void Remove()
	{
		AssertListView();
		ListView.Items.Remove(this);
	}
	#endregion Public Methods

	#region Internal Methods

	internal Image GetImageByIndex(int index)
	{
		AssertListView();
		return AffectImage(ListView.GetImageByIndex(index));
	}

	internal Image GetImageByKey(string key)
	{
		AssertListView();
		return AffectImage(ListView.GetImageByKey(key));
	}

	internal int GetSubItemLeft(ListViewXSubItem subItem, ReadOnlyCollection<ListViewXColumn> visibleColumns)
	{
		AssertListView();
		var column = ColumnForSubItem(subItem);
		// Lookup goes through the visible reordered columns, so hidden columns take no space and
		// reordered columns count in display order.
		var columnIndex = visibleColumns.IndexOf(column);
		Trace.Assert(columnIndex != -1);

		// The left edge is the start of the items area plus the widths of all visible columns
		// displayed before this one. For example, with widths 30 and 50 before it, the result is
		// ItemsRectangle.Left + 80.
		var offset = ListView.ItemsRectangle.Left;
		for (var i = 0; i < columnIndex; ++i)
		{
			var otherColumn = visibleColumns[i];
			offset += otherColumn.Width;
		}

		return offset;
	}

	internal int GetSubItemWidth(ListViewXSubItem subItem, ReadOnlyCollection<ListViewXColumn> visibleColumns)
	{
		AssertListView();
		var column = ColumnForSubItem(subItem);
		if (column == null)
		{
			return 0;
		}

		var columnIndex = visibleColumns.IndexOf(column);
		Trace.Assert(columnIndex != -1);

		var width = column.Width;
		// An overflowing cell extends over following visible columns until it reaches one whose
		// sub-item is visible.
		if (subItem.CanOverflowToOtherColumns)
		{
			for (var i = columnIndex + 1; i < visibleColumns.Count; ++i)
			{
				var otherColumn = visibleColumns[i];
				var otherColumnIndex = otherColumn.Index;
				// Columns with no matching sub-item in this item are skipped: they neither stop
				// the overflow nor add their width.
				if (otherColumnIndex >= _subItems.Count)
				{
					continue;
				}

				if (_subItems[otherColumnIndex].Visible)
				{
					// We reached an active subitem so our overflow should end and become clipped
					break;
				}

				// Only columns whose sub-item is hidden add their width. For example, a 30 px cell
				// followed by two 40 px hidden cells gets 110 px.
				width += otherColumn.Width;
			}
		}

		return width;
	}

	internal void Invalidate(Rectangle rect)
	{
		// An empty rectangle, such as zero bounds for a hidden item, is ignored so no empty redraw
		// is requested.
		if (rect.Area() == 0)
		{
			return;
		}

		if (ListView != null)
		{
			ListView.Invalidate(rect);
		}
	}

	internal void OnHovered(Point mousePos)
	{
		// The item is marked hovered first, then each sub-item is set by whether its own bounds
		// hold the mouse, so at most the sub-items under the cursor are hovered.
		HoveredInternal = true;
		foreach (var subItem in _subItems)
		{
			subItem.HoveredInternal = subItem.Bounds.Contains(mousePos);
		}
	}

	internal void OnImageListChanged()
	{
		InvalidateSubItemsImageCache();
	}

	internal void OnSortNeeded()
	{
		AssertListView();
		ListView.OnSortNeeded();
	}

	internal void OnSortPropertyChanged(ListViewXColumn column)
	{
		if (ListView != null)
		{
			ListView.OnSortPropertyChanged(column);
		}
	}

	internal void OnUnHovered(bool fromMouseOut)
	{
		HoveredInternal = false;
		foreach (var subItem in _subItems)
		{
			subItem.OnUnHovered(fromMouseOut);
		}
	}

	internal void Paint(Graphics g, Rectangle clipRect, int innerHeight)
	{
		AssertListView();
		var itemBounds = Bounds;
		if (!itemBounds.IntersectsWith(clipRect))
		{
			return;
		}

		if (_backColor != null)
		{
			DrawBackColour(g, itemBounds);
		}

		// The disabled tint is drawn on top of any custom back-colour. Both use 50% alpha, so the
		// two blend.
		if (!_enabled)
		{
			if (ListView.DisabledBackColor != null)
			{
				DrawDisabledBackColour(g, itemBounds);
			}
		}

		// The border colour is the list fore-colour at half opacity and is shared by the selected,
		// hovered and focused outlines.
		var borderColour = Color.FromArgb(128, ListView.ForeColor);
		// A selected item draws its own dotted focus outline in DrawSelected. Hover and focus are
		// drawn separately only when the item is not selected.
		if (_selected)
		{
			DrawSelected(g, itemBounds, borderColour);
		}
		else
		{
			if (Hovered)
			{
				DrawHovered(g, itemBounds, borderColour);
			}

			if (Focused && ListView.Focused)
			{
				DrawFocused(g, itemBounds, borderColour);
			}
		}

		// Sub-items are painted only when columns exist, because their bounds are worked out from
		// columns.
		if (ListView.Columns.Count > 0)
		{
			SubItems.Where(subItem => subItem.Visible).Each(subItem => subItem.Paint(g, clipRect, innerHeight));
		}
	}

	#endregion Internal Methods

	#region Protected Methods

	/// <summary>
	/// Called when the <see cref="Enabled"/> property is changed.
	/// </summary>
	/// <param name="newValue">
	/// The new value of the <see cref="Enabled"/> property.
	/// </param>
	protected void OnEnabledChanged(bool newValue)
	{
		if (!newValue)
		{
			// Disabling clears the selection. The Selected setter allows false on a disabled item,
			// so this always takes effect.
			Selected = false;
		}

		// Cached sub-item images depend on the enabled state through AffectImage, so they must be
		// regenerated.
		InvalidateSubItemsImageCache();
	}

	/// <summary>
	/// Called when the <see cref="Focused"/> property is about to be changed.
	/// </summary>
	/// <param name="newValue">
	/// The value the <see cref="Focused"/> property is about to be changed to.
	/// </param>
	protected void OnFocusedChanging(bool newValue)
	{
		if (ListView != null)
		{
			ListView.OnItemFocusedChanging(newValue);
		}
	}

	/// <summary>
	/// Called when the <see cref="HoveredInternal"/> property is changed.
	/// </summary>
	protected void OnHoveredChanged()
	{
		if (ListView != null)
		{
			ListView.OnItemHoveredChanged();
		}
	}

	/// <summary>
	/// Called when the <see cref="HoveredInternal"/> property is about to be changed.
	/// </summary>
	/// <param name="newValue">
	/// The value the <see cref="HoveredInternal"/> property is about to be changed to.
	/// </param>
	protected void OnHoveredChanging(bool newValue)
	{
		if (ListView != null)
		{
			ListView.OnItemHoveredChanging(newValue);
		}
	}

	/// <summary>
	/// Called when the <see cref="Selected"/> property is about to be changed.
	/// </summary>
	/// <param name="newValue">
	/// The value the <see cref="Selected"/> property is about to be changed to.
	/// </param>
	protected void OnSelectedChanging(bool newValue)
	{
		if (ListView != null)
		{
			ListView.OnItemSelectionChanging(newValue);
		}
	}

	/// <summary>
	/// Called when the <see cref="Selected"/> property is changed.
	/// </summary>
	protected void OnSelectionChanged()
	{
		InvalidateSubItemsImageCache();

		if (ListView != null)
		{
			ListView.OnItemSelectionChanged();
		}
	}

	#endregion Protected Methods

	#region Private Methods

	private Image AffectImage(Image source)
	{
		// The disabled look takes priority over the reduced-saturation look for unselected items.
		if (!_enabled)
		{
			return ImageHelper.GenerateDisabledImage(source);
		}

		// Unselected items get a reduced-saturation version of the image, using a 0.4 factor, when
		// the list asks for it.
		if (ListView.NonSelectedItemImagesHaveReducedSaturation && !_selected)
		{
			return ImageHelper.GenerateNormalFromHot(source, 0.4f);
		}

		return source;
	}

	private void AssertListView()
	{
		if (ListView == null)
		{
			throw new InvalidOperationException("Operation only valid when added to a list.");
		}
	}

	private void DrawBackColour(Graphics g, Rectangle bounds)
	{
		if (_backColor == null)
		{
			// Nothing to draw
			return;
		}

		using (var backBrush = new SolidBrush(Color.FromArgb(128, _backColor.Value)))
		{
			using (var borderPen = new Pen(backBrush))
			{
				g.FillRectangle(backBrush, bounds);
				g.DrawRectangle(borderPen, bounds);
			}
		}
	}

	private void DrawDisabledBackColour(Graphics g, Rectangle bounds)
	{
		if (ListView.DisabledBackColor == null)
		{
			// Should not be here at all
			return;
		}

		using (var backBrush = new SolidBrush(Color.FromArgb(128, ListView.DisabledBackColor.Value)))
		{
			using (var borderPen = new Pen(backBrush))
			{
				g.FillRectangle(backBrush, bounds);
				g.DrawRectangle(borderPen, bounds);
			}
		}
	}

	private void DrawFocused(Graphics g, Rectangle bounds, Color borderColour)
	{
		using (var borderPen = new Pen(borderColour, ListView.HighlightBorderWidth))
		{
			// Focused is always true when this is called from Paint, so the outline is always
			// dotted.
			if (Focused)
			{
				borderPen.DashStyle = DashStyle.Dot;
			}

			g.DrawRectangle(borderPen, bounds);
		}
	}

	private void DrawHovered(Graphics g, Rectangle bounds, Color borderColour)
	{
		// Hover is a faint version of selection, using alpha 48 against 128 for both the fill and
		// the border.
		var activeColour = Color.FromArgb(48, ListView.SelectionColourInternal);
		using (var borderPen = new Pen(Color.FromArgb(48, borderColour), ListView.HighlightBorderWidth))
		{
			using (var fillBrush = new SolidBrush(activeColour))
			{
				g.FillRectangle(fillBrush, bounds);
				g.DrawRectangle(borderPen, bounds);
			}
		}
	}

	private void DrawSelected(Graphics g, Rectangle bounds, Color borderColour)
	{
		var activeColour = Color.FromArgb(128, ListView.SelectionColourInternal);
		using (var borderPen = new Pen(borderColour, ListView.HighlightBorderWidth))
		{
			if (Focused && ListView.Focused)
			{
				borderPen.DashStyle = DashStyle.Dot;
			}

			using (var fillBrush = new SolidBrush(activeColour))
			{
				g.FillRectangle(fillBrush, bounds);
				g.DrawRectangle(borderPen, bounds);
			}
		}
	}

	private void InvalidateSubItemsImageCache()
	{
		foreach (var subItem in _subItems)
		{
			subItem.InvalidateImageCache();
		}
	}

	private void SubItemsAdded(object sender, AddedEventArgs<ListViewXSubItem> e)
	{
		// Taking ownership here means a sub-item added to this collection points at this item.
		// Removal and clearing reset the reference to null.
		e.Item.Item = this;
		Invalidate();
	}

	private void SubItemsCleared(object sender, EventArgs e)
	{
		Invalidate();
	}

	/// <summary>
	/// References are cleared before the collection is emptied, because after Cleared the sub-items
	/// can no longer be reached.
	/// </summary>
	private void SubItemsClearing(object sender, EventArgs e)
	{
		foreach (var item in _subItems)
		{
			item.Item = null;
		}
	}

	private void SubItemsRemoved(object sender, RemovedEventArgs<ListViewXSubItem> e)
	{
		e.Item.Item = null;
		Invalidate();
	}

	#endregion Private Methods

	#region Private Fields

	Color? _backColor;

	bool _enabled = true;
	bool _focused;
	bool _selected;
	readonly EventableCollection<ListViewXSubItem> _subItems = new EventableCollection<ListViewXSubItem>();
	#endregion Private Fields
}
}
