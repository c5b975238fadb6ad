namespace GarbeNix.UI.Lists
{
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Helper;
using GarbeNix.Common.Collections.Generic;

/// <summary>
/// Describes a subitem that implements a progress bar.
/// </summary>
[SuppressMessage("Microsoft.Naming",
	"CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId="SubItem",
	Justification="Changing this to 'Subitem' would reduce clarity.")]
public class ListViewXProgressSubItem : ListViewXSubItem
{
	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXProgressSubItem"/> class.
	/// </summary>
	public ListViewXProgressSubItem()
	{
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="ListViewXProgressSubItem"/> class.
	/// </summary>
	/// <param name="initialProgress">The value for <see cref="Progress"/> to start with.</param>
	public ListViewXProgressSubItem(int initialProgress)
	{
		Progress = initialProgress;
	}

	#region Properties

	/// <summary>
	/// Gets or sets the percent complete to be drawn by this subitem.
	/// </summary>
	/// <value>
	/// The value is an integer between 0 and 100 inclusive. Values outside this range are clamped.
	/// </value>
	public int Progress
	{
		get
		{
			return _progress;
		}

		set
		{
			// Values are clamped to 0 to 100, so -5 is stored as 0 and 150 as 100. The width
			// calculation relies on that range.
			_progress = Math.Max(0, Math.Min(100, value));
			Invalidate();
		}
	}

	/// <summary>
	/// Gets or sets the fore-colour to use to render the progress bar in
	/// <see cref="ListViewX.Style"/> Style.
	/// </summary>
	/// <value>
	/// If left unchanged, the value of this property after construction is
	/// <see cref="Color.MistyRose"/>.
	/// </value>
	public Color XStyleForeColor
	{
		get
		{
			return _xStyleForeColor;
		}

		set
		{
			_xStyleForeColor = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets or sets the end colour to use when rendering this subitem for a list view with
	/// <see cref="ListViewX.Style"/> of Style when <see cref="XStyleGradient"/>
	/// is <c>true</c>.
	/// </summary>
	/// <value>
	/// If left unchanged, the default value is to darken the colour of <see cref="XStyleForeColor"/>
	/// to produce a smooth transition.
	/// </value>
	/// <remarks>
	/// This property, even when set, only has an effect when <see cref="XStyleGradient"/> is
	/// <c>true</c>.
	/// </remarks>
	public Color? XStyleForeColorEnd
	{
		get
		{
			return _xStyleForeColorEnd;
		}

		set
		{
			_xStyleForeColorEnd = value;
			Invalidate();
		}
	}

	/// <summary>
	/// Gets or sets a value indicating whether a gradient is to be used to render the background
	/// colour of the progress bar when the parent list view's <see cref="ListViewX.Style"/>
	/// property is set to <see cref="ListViewXStyle.Style"/>.
	/// </summary>
	/// <value>
	/// If <c>true</c> (the default value), the background of the progress bar is rendered using a
	/// gradient transitioning from <see cref="XStyleForeColor"/> to <see
	/// cref="XStyleForeColorEnd"/>. If <c>false</c>, a single solid colour will be used.
	/// </value>
	public bool XStyleGradient
	{
		get
		{
			return _xStyleGradient;
		}

		set
		{
			_xStyleGradient = value;
			Invalidate();
		}
	}

	#endregion Properties

	#region Public Methods

	/// <inheritdoc/>
	public override void ContentPaint(Graphics graphics, Rectangle clipRect, int innerHeight)
	{
		// Only ContentBounds is used. The clip rectangle is not consulted, so the bar is always
		// painted in full.
		RenderXStyle(graphics, ContentBounds, innerHeight);
	}
	#endregion Public Methods
	#region Protected Methods

	/// <inheritdoc />
	protected override int CompareToInternal(ListViewXSubItem other)
	{
		var otherPI = other as ListViewXProgressSubItem;
		if (otherPI != null)
		{
			// Progress cells compare by percentage only.
			return _progress.CompareTo(otherPI._progress);
		}

		// Different implementation, so display this subitem greater.
		return 1;
	}

	#endregion Protected Methods

	#region Private Methods

	[SuppressMessage("Microsoft.Reliability",
		"CA2000:Dispose objects before losing scope", Justification="Reviewed")]
	private Brush CreateBrush(Rectangle currentProgressRect)
	{
		if (!_xStyleGradient)
		{
			return new SolidBrush(_xStyleForeColor);
		}

		// Without an explicit end colour, the gradient runs vertically from the fore-colour to a
		// darker version of it.
		return new LinearGradientBrush(currentProgressRect,
			_xStyleForeColor, _xStyleForeColorEnd ?? _xStyleForeColor.Darken(128),
			LinearGradientMode.Vertical);
	}

	private void RenderXStyle(Graphics g, Rectangle bounds, int innerHeight)
	{
		// The bar uses innerHeight and is centred vertically in the cell, not stretched to the
		// cell height.
		var newBounds = bounds.GetVerticallyCenteredRect(innerHeight);
		using (Brush borderBrush = new SolidBrush(Color.FromArgb(128, Color.Black)))
		{
			using (var borderPen = new Pen(borderBrush))
			{
				g.RenderRoundedRect(newBounds, borderPen, borderBrush, true, false);
			}
		}

		var backPadding = new Padding(2);
		// The fill sits 2 px inside the outline on every side.
		var progressRect = newBounds.ApplyPadding(backPadding);
		// The width is scaled by integer division after multiplying. For example, a 96 px interior
		// at 37% gives 96 * 37 / 100 = 35 px. Multiplying first keeps small percentages from
		// truncating to zero too early.
		progressRect = new Rectangle(progressRect.X, progressRect.Y, progressRect.Width * _progress / 100,
			progressRect.Height);
		// At 0% or on a very small cell the fill is empty, so nothing is drawn. This also avoids a
		// zero-size gradient rectangle, which LinearGradientBrush rejects.
		if ((progressRect.Width <= 0) || (progressRect.Height <= 0))
		{
			return;
		}

		using (var fillBrush = CreateBrush(progressRect))
		{
			using (var fillPen = new Pen(fillBrush))
			{
				g.RenderRoundedRect(progressRect, fillPen, fillBrush, true, false);
			}
		}
	}

	#endregion Private Methods
	#region Private Fields

	Color _xStyleForeColor = Color.MistyRose;
	Color? _xStyleForeColorEnd;
	bool _xStyleGradient = true;
	int _progress;
	#endregion Private Fields
}
}
