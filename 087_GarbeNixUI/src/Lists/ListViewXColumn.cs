namespace GarbeNix.UI.Lists
{
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using Helper;
/// <summary>
/// Describes a column in a <see cref="ListViewX"/> column header.
/// </summary>
/// <remarks>
/// The header contains a horizontal line at its base. Each column may extend the horizontal line
/// into a vertical seperator.
/// </remarks>
public class ListViewXColumn
{
	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXColumn" /> class.
	/// </summary>
	public ListViewXColumn()
	{
		// The parameterless constructor keeps the header text non-null, so painting and measuring
		// never see a null string.
		_headerText = string.Empty;
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXColumn" /> class.
	/// </summary>
	/// <param name="headerText">
	/// The value to be assigned to the <see cref="ListViewXColumn.HeaderText"/> property.
	/// </param>
	public ListViewXColumn(string headerText)
	{
		_headerText = headerText;
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXColumn" /> class.
	/// </summary>
	/// <param name="headerText">
	/// The value to be assigned to the <see cref="ListViewXColumn.HeaderText"/> property.
	/// </param>
	/// <param name="alignment">
	/// The value to be assigned to the <see cref="ListViewXColumn.Align"/> property.
	/// </param>
	public ListViewXColumn(string headerText, ContentAlignment alignment)
	{
		_headerText = headerText;
		_alignment = alignment;
	}

	#region Properties

	/// <summary>
	/// Gets or sets the alignment of the text contained in this column.
	/// </summary>
	/// <value>
	/// The default value of this property is <see cref="ContentAlignment.MiddleCenter"/>.
	/// </value>
	/// <remarks>
	/// Changing this property will cause the <see cref="Invalidate"/> method to be called.
	/// </remarks>
	public ContentAlignment Align
	{
		get
		{
			return _alignment;
		}

		set
		{
			_alignment = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets or sets the comparer used to sort items when the list view's <see
	/// cref="ListViewX.AllowSorting"/> property is set to <c>true</c>.
	/// </summary>
	/// <value>
	/// The default value of this property is <c>null</c>.
	/// </value>
	/// <remarks>
	/// When this property contains <c>null</c>, the <see cref="ListViewXSubItem"/>s contained by
	/// <see cref="ListViewXItem"/>s will be sorted using the <see
	/// cref="IComparable&lt;ListViewItem&gt;">IComparable&lt;ListViewXItem&gt;</see> interface
	/// they implement.
	/// </remarks>
	/// <threadsafety static="true" instance="false"/>
	[DefaultValue(null)]
	public IComparer<ListViewXSubItem> Comparer
	{
		get
		{
			return _comparer;
		}

		set
		{
			_comparer = value;
			OnCheckSortNeeded();
		}
	}

	/// <summary>
	/// Gets the index of this column accounting for column reordering.
	/// </summary>
	/// <value>
	/// <para>
	/// The normal <see cref="Index"/> property gets the index of the column in the underlying
	/// list. This property, on the other hand, gets the index of the column as displayed on the
	/// screen (i.e. accounting for reordering).
	/// </para>
	/// <para>
	/// This property does not account for invisible columns, as that simplifies cell lookup code.
	/// </para>
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the value of this property is about to be retrieved but the column is not added
	/// to a list (that is, the value of the <see cref="Index"/> property is -1).
	/// </exception>
	public int DisplayIndex
	{
		get
		{
			AssertListView();
			// Hidden columns are not in the visible reordered list, so a column with Visible false
			// gets -1 here rather than an exception.
			return ListView.VisibleReorderedColumns.IndexOf(this);
		}
	}

	/// <summary>
	/// Gets the font used to display the text in this column.
	/// </summary>
	/// <value>
	/// This property is always equal to the contained list view control's <see
	/// cref="Control.Font"/> property except that the <see cref="FontStyle"/> of the returned
	/// object is determined by the <see cref="FontStyle"/> property of this class.
	/// </value>
	public Font Font
	{
		get
		{
			AssertListView();
			// The font is built once from the control's font and cached. FontStyle disposes it and
			// clears the cache so the next read rebuilds it. A later change to the control's font
			// is not picked up until FontStyle is set again.
			return _font ?? (_font = new Font(ListView.Font, _fontStyle));
		}
	}

	/// <summary>
	/// Gets or sets the font style of the fonts generated for <see cref="Font"/>.
	/// </summary>
	/// <value>
	/// The default value of this property is <see cref="FontStyle.Bold"/>.
	/// </value>
	public FontStyle FontStyle
	{
		get
		{
			return _fontStyle;
		}

		set
		{
			// The style is stored before the cached font is dropped, so the rebuild in Font uses
			// the new style.
			_fontStyle = value;
			if (_font != null)
			{
				// Only this column created the cached font, so it is disposed here rather than
				// left for the finalizer.
				_font.Dispose();
			}

			_font = null;
			// A bold or larger style can change the text height, so the control is told to
			// recompute the header height and not just redraw.
			OnHeightAffectingPropertyChanged();
		}
	}

	/// <summary>
	/// Gets the fore-colour of the text in this column.
	/// </summary>
	/// <value>
	/// This property is always identical to the value of the <see cref="Control.ForeColor"/>
	/// property of the view control containing this column.
	/// </value>
	public Color ForeColor
	{
		get
		{
			AssertListView();
			return ListView.ForeColor;
		}
	}

	/// <summary>
	/// Gets the bounds of this column in its view control.
	/// </summary>
	/// <value>
	/// A <see cref="Rectangle"/> representing the bounds of the column header, including borders,
	/// but excluding the word-wrap padding added by <see
	/// cref="ListViewX.ColumnHeaderPadding"/>.
	/// </value>
	/// <exception cref="InvalidOperationException">
	/// Thrown when the column is not added to a view control.
	/// </exception>
	public Rectangle HeaderBounds
	{
		get
		{
			AssertListView();
			return ListView.GetHeaderBounds(this);
		}
	}

	/// <summary>
	/// Gets or sets the text displayed in the column header.
	/// </summary>
	/// <value>
	/// The default value is the empty string.
	/// </value>
	/// <remarks>
	/// Changing this property will cause the <see cref="Invalidate"/> method to be called.
	/// </remarks>
	public string HeaderText
	{
		get
		{
			return _headerText;
		}

		set
		{
			_headerText = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets the index of this column in the control that contains it.
	/// </summary>
	/// <value>
	/// The index of this column in the control that contains it, or -1 if it is not added to one.
	/// </value>
	public int Index
	{
		get
		{
			AssertListView();
			return ListView.Columns.IndexOf(this);
		}
	}

	/// <summary>
	/// Gets or sets a value indicating whether this column has a vertical line down the right of
	/// its bounds.
	/// </summary>
	/// <value>
	/// Implementations must return true to show a seperator and false to hide the seperator.
	/// Seperators do not have to appear, however.
	/// </value>
	/// <remarks>
	/// Changing this property will cause the <see cref="Invalidate"/> method to be called.
	/// </remarks>
	[SuppressMessage("Microsoft.Naming",
		"CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId="Seperator",
		Justification="What sort of dictionary doesn't include the word 'Seperator'? FFS.")]
	public bool ShowSeperator
	{
		get
		{
			return _showSeperator;
		}

		set
		{
			_showSeperator = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets and sets whether this column is rendered and participates in layout.
	/// </summary>
	/// <value>
	/// Default value is <c>true</c>.
	/// </value>
	public bool Visible
	{
		get
		{
			return _visible;
		}

		set
		{
			// Assignments that do not change the value return early, so they never reach
			// OnVisibleChanged and never need a containing list.
			if (value != _visible)
			{
				_visible = value;
				OnVisibleChanged();
			}
		}
	}

	/// <summary>
	/// Gets or sets the width of this column.
	/// </summary>
	/// <value>
	/// If unchanged, the value of this property is 30.
	/// </value>
	/// <remarks>
	/// Changing this property will cause the <see cref="Invalidate"/> method to be called.
	/// </remarks>
	public int Width
	{
		get
		{
			return _width;
		}

		set
		{
			// There is no range check. A zero or negative width is stored as given and used
			// directly when cell lefts and widths are summed.
			_width = value;
			// OnWidthChanged asserts a containing list, so setting Width on a column not yet added
			// throws InvalidOperationException.
			OnWidthChanged();
		}
	}

	internal ListViewX ListView { get; set; }

	#endregion Properties

	#region Methods

	/// <summary>
	/// Requests that this column be redrawn.
	/// </summary>
	/// <remarks>
	/// Most properties on this class automatically call <see cref="Invalidate"/> when changed, but
	/// in case you need to call it you can do so using this method. In general it is best to avoid
	/// calling this method uneccessarily because unnecessary redraw requests are a performance
	/// hit.
	/// </remarks>
	public void Invalidate()
	{
		// Before the column is added to a list there is nothing to redraw, so property changes are
		// just stored.
		if (ListView != null)
		{
			ListView.Invalidate();
		}
	}
	#endregion Methods
	#region Internal Methods

	/// <summary>
	/// Both sub-items are looked up by this column's position in the underlying column list, not
	/// its displayed position. Each item must have at least Index + 1 sub-items, or the indexer
	/// fails.
	/// </summary>
	internal int CompareItems(ListViewXItem a, ListViewXItem b)
	{
		var subItemA = a.SubItems[Index];
		var subItemB = b.SubItems[Index];

		// A comparer set on the column takes priority. Otherwise the sub-item's own CompareTo
		// decides, which lets sub-item types such as progress cells order themselves.
		if (_comparer != null)
		{
			return _comparer.Compare(subItemA, subItemB);
		}

		return subItemA.CompareTo(subItemB);
	}

	internal void Paint(Graphics g, Rectangle clipRect)
	{
		// Layout uses the header bounds minus the list's header padding. The same box is used for
		// the clip test and for drawing.
		var box = HeaderBounds.ApplyPadding(ListView.HeaderPadding);
		if (!box.IntersectsWith(clipRect))
		{
			// Not displayable right now - ignore.
			return;
		}

		Image sortImage = null;
		var labelBounds = box;
		// Only the primary sorted column shows an arrow. A secondary sort column is drawn like an
		// unsorted one.
		if (ListView.PrimarySortedColumn == this)
		{
			if (ListView.SortOrder == SortOrder.Ascending)
			{
				sortImage = Properties.ImageResources._16x11_sort_asc;
			}

			if (ListView.SortOrder == SortOrder.Descending)
			{
				sortImage = Properties.ImageResources._16x11_sort_desc;
			}

			if (sortImage != null)
			{
				// Space for the arrow and its gap is taken off the right of the label box before
				// the text is drawn, so ellipsis truncation leaves room for the arrow. For
				// example, a 16 px wide arrow with 3 px spacing reserves 19 px.
				labelBounds = labelBounds.ApplyPadding(new Padding(0, 0, sortImage.Width + SortImageSpacing, 0));
			}
		}

		TextRenderer.DrawText(g, _headerText,
			Font, labelBounds, ForeColor,
			_alignment.FormatFlagsFromAlignment() | TextFormatFlags.EndEllipsis);

		// The text is measured with the same flags and box used for drawing, so the arrow can be
		// placed just after the visible text.
		var stringMeasure = TextRenderer.MeasureText(g, _headerText, Font, labelBounds.Size,
			_alignment.FormatFlagsFromAlignment() | TextFormatFlags.EndEllipsis);

		if (sortImage != null)
		{
			// For left alignment the arrow starts right after the text plus the spacing. The
			// switch below moves it by the slack the alignment puts before the text.
			var imageLeft = labelBounds.Left + stringMeasure.Width + SortImageSpacing;
			var horizontalOffset = 0;
			switch (_alignment)
			{
				case ContentAlignment.TopCenter:
				case ContentAlignment.MiddleCenter:
				case ContentAlignment.BottomCenter:
					// Centred text starts half the slack in. For example, a 100 px label box
					// holding 60 px of text puts the arrow at left + 20 + 60 + 3 = left + 83.
					horizontalOffset = (labelBounds.Width - stringMeasure.Width) / 2;
					break;

				case ContentAlignment.TopRight:
				case ContentAlignment.MiddleRight:
				case ContentAlignment.BottomRight:
					// Right-aligned text ends at the label box's right edge, so the arrow lands in
					// the reserved strip. The text's offset equals the whole slack.
					horizontalOffset = labelBounds.Width - stringMeasure.Width;
					break;

				default:
					break;
			}

			imageLeft += horizontalOffset;
			g.DrawImageUnscaled(sortImage, 
				new Point(imageLeft, labelBounds.Top + (labelBounds.Height - sortImage.Height) / 2));
		}
	}

	#endregion Internal Methods

	#region Protected Methods

	/// <summary>
	/// Called when a property on this class changes such that the column's header text height
	/// could have changed.
	/// </summary>
	/// <remarks>
	/// This method is typically used to notify the containing list view control that the column's
	/// header text may have changed height.
	/// </remarks>
	protected void OnHeightAffectingPropertyChanged()
	{
		if (ListView != null)
		{
			ListView.OnHeightAffectingPropertyChanged();
		}
	}

	/// <summary>
	/// Called when the <see cref="Visible"/> property changes.
	/// </summary>
	protected void OnVisibleChanged()
	{
		// Unlike Invalidate, this throws when the column is not in a list. Visible skips this call
		// when the value is unchanged.
		AssertListView();
		ListView.Invalidate();
	}

	/// <summary>
	/// Called when the <see cref="Width"/> property changes.
	/// </summary>
	/// <remarks>
	/// This method is typically used to notify the containing list view control that the column
	/// changed in width.
	/// </remarks>
	protected void OnWidthChanged()
	{
		AssertListView();
		ListView.Invalidate();
	}

	#endregion Protected Methods

	#region Private Methods

	private void AssertListView()
	{
		if (ListView == null)
		{
			throw new InvalidOperationException("Operation only valid when added to a list.");
		}
	}

	/// <summary>
	/// A comparer change only matters if this column is currently used for sorting. Otherwise the
	/// next sort picks up the new comparer.
	/// </summary>
	private void OnCheckSortNeeded()
	{
		if (ListView == null)
		{
			// Doesn't matter. It's not in a list when we change it.
			return;
		}

		// Both the primary and the secondary sort column trigger a re-sort, since either can
		// decide the row order.
		if ((ListView.PrimarySortedColumn == this) || (ListView.SecondarySortedColumn == this))
		{
			// This needs to be propogated to the view control because it means
			// more sorting must occur.
			ListView.OnSortNeeded();
		}
	}

	#endregion Private Methods

	#region Private Fields

	const int SortImageSpacing = 3;

	ContentAlignment _alignment = ContentAlignment.MiddleCenter;
	IComparer<ListViewXSubItem> _comparer;

	Font _font;
	FontStyle _fontStyle = FontStyle.Bold;

	string _headerText;
	bool _showSeperator;
	bool _visible = true;
	int _width = 30;

	#endregion Private Fields
}
}
