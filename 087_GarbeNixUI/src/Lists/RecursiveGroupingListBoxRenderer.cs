using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;

using GarbeNix.UI.Helper;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Lists
{
  /// <summary>
  /// Provides rendering functionality for a RecursiveGroupingListBox.
  /// </summary>
  public class RecursiveGroupingListBoxRenderer
  {
    private readonly int _itemHeight = 20;
    private readonly int _itemTopOffset = 1;
    private bool _crossHighlighted;
    private bool _tickHighlighted;
    private Color? _headingColour = System.Drawing.ColorTranslator.FromHtml("#B4CAEA");
    private Color? _headingHighlightColour = System.Drawing.ColorTranslator.FromHtml("#D9DDEE");

    /// <summary>
    /// Initializes a new instance of the RecursiveGroupingListBoxRenderer class.
    /// </summary>
    /// <param name="listBox">The RecursiveGroupingListBox object the renderer instance 
    /// will be associated with</param> 
    [SuppressMessage(
      "Microsoft.Reliability",
      "CA2000:Dispose objects before losing scope",
      Justification = "Objects become owned by others.")]
    [SuppressMessage(
      "Microsoft.Usage",
      "CA2214:DoNotCallOverridableMethodsInConstructors",
      Justification = "Intended.")]
    public RecursiveGroupingListBoxRenderer(RecursiveGroupingListBox listBox)
    {
      this.MouseLocation = Point.Empty;
      this.CurrentHotTrackItem = -1;

      this.CircleBlueClose = LegacyResources.CircleBlueClose;
      this.CircleBlueTick = LegacyResources.CircleBlueTick;
      this.CircleTealRight = LegacyResources.CircleTealRight;
      this.CircleTealDown = LegacyResources.CircleTealDown;
      this.CircleGreenTick = LegacyResources.CircleGreenTick;
      this.CircleGreenDown = LegacyResources.CircleGreenDown;
      this.CircleGreenRight = LegacyResources.CircleGreenRight;
      this.YellowCross = LegacyResources.YellowCross;
      this.YellowTick = LegacyResources.YellowTick;
      this.TickImage = LegacyResources.SexyTickSmall;
      this.CircleRedClose = LegacyResources.CircleRedClose;

      this.FontItemText = new Font(
        "Segoe UI",
        8.25f,
        FontStyle.Regular);

      this.FontGroupSelectedText = new Font(
        "Segoe UI",
        8.25f,
        FontStyle.Regular);

      this.FontGroupTitle = new Font(
        "Segoe UI",
        8.25f,
        FontStyle.Bold);

      this.ListBox = listBox;
      // The off-screen buffer and graphics are created only in this handler. Rendering needs them,
      // so the list box must be resized at least once before it is painted.
      this.ListBox.Resize += this.ListBoxResize;

      if(this.ListBox.Columns.Count == 0)
      {
        ColumnHeader col = new ColumnHeader { Width = 200,
          Text = Strings.RecursiveGroupingListBoxRenderer_ColumnTitleDefault };
        this.ListBox.Columns.Add(col);
      }

      this.ListBox.OwnerDraw = true;
      this.ListBox.VirtualMode = true;
      this.ListBox.View = View.Details;
      this.ListBox.FullRowSelect = true;
      this.ListBox.HideSelection = false;
      this.ListBox.HeaderStyle = ColumnHeaderStyle.None;
      this.DottedPen = new Pen(Brushes.Black, 1)
                     { DashStyle = DashStyle.Dot };

      float dpiMultiplier;
      using(var graphics = this.ListBox.CreateGraphics())
      {
        dpiMultiplier = graphics.DpiY / 96;
      }

      // Scale the base row height by the vertical DPI relative to 96. At 144 DPI the multiplier is
      // 1.5, so 20 becomes 30 and the top offset below becomes (30 - 18) / 2 = 6, which centres an
      // 18 px glyph band. ItemHeight is virtual, so a derived class's override runs here before
      // its own constructor body.
      this._itemHeight = (int)(this.ItemHeight * dpiMultiplier);
      this._itemTopOffset = (this._itemHeight - 18) / 2;

      var imageList = new ImageList();
      // A details ListView sizes its rows from the small image list's image height. This 1 px wide
      // list therefore only fixes the row height; the images themselves are never drawn.
      imageList.ImageSize = new Size(1, this._itemHeight - 1);

      this.ListBox.SmallImageList = imageList;

      // This must run after ListBox is assigned, because the gradient brushes are sized from the
      // list box's width and height.
      this.CreateBrushes();
    }

    /// <summary>
    /// Gets or sets the highlight colour of group item headings.
    /// </summary>
    [Description("The colour of the headings.")]
    [Category("Appearance")]
    public Color? HeadingColor
    {
      get 
      { 
        return this._headingColour;
      }
      set
      {
        this._headingColour = value;
        this.CreateBrushes();
      }
    }

    /// <summary>
    /// Gets or sets the highlight colour of group item headings when highlighted.
    /// </summary>
    [Description("The colour of the headings when highlighted.")]
    [Category("Appearance")]
    public Color? HeadingHighlightColor
    {
      get 
      { 
        return this._headingHighlightColour;
      }
      set
      {
        this._headingHighlightColour = value;
        this.CreateBrushes();
      }
    }

    /// <summary>
    /// Gets or sets the blue circles with a cross in it.
    /// </summary>
    protected Image CircleBlueClose { get; set; }

    /// <summary>
    /// Gets or sets the blue circles with a tick in it.
    /// </summary>
    protected Image CircleBlueTick { get; set; }

    /// <summary>
    /// Gets or sets the circles with green arrows pointing down.
    /// </summary>
    protected Image CircleGreenDown { get; set; }

    /// <summary>
    /// Gets or sets the circles with green arrows pointing right.
    /// </summary>
    protected Image CircleGreenRight { get; set;}

    /// <summary>
    /// Gets or sets the green circles with a tick in it.
    /// </summary>
    protected Image CircleGreenTick { get; set; }

    /// <summary>
    /// Gets or sets the red circles with a cross in it.
    /// </summary>
    protected Image CircleRedClose { get; set; }

    /// <summary>
    /// Gets or sets the circles with teal arrows pointing down.
    /// </summary>
    protected Image CircleTealDown { get; set; }

    /// <summary>
    /// Gets or sets the circles with teal arrows pointing right.
    /// </summary>
    protected Image CircleTealRight { get; set; }

    /// <summary>
    /// Gets or sets the currently hot-tracked item.
    /// </summary>
    protected int CurrentHotTrackItem { get; set; }

    /// <summary>
    /// Gets or sets the dotted pen.
    /// </summary>
    protected Pen DottedPen { get; private set; }

    /// <summary>
    /// Gets or sets the font brush.
    /// </summary>
    protected Brush FontBrush { get; private set; }

    /// <summary>
    /// Gets or sets the font used by group names for displaying the counter.
    /// </summary>
    protected Font FontGroupSelectedText { get; set; }

    /// <summary>
    /// Gets or sets the font used by group names.
    /// </summary>
    protected Font FontGroupTitle { get; set; }

    /// <summary>
    /// Gets or sets the font used by leaf items.
    /// </summary>
    protected Font FontItemText { get; set; }

    /// <summary>
    /// Gets or sets the grey font brush.
    /// </summary>
    protected Brush GreyFontBrush { get; private set; }

    /// <summary>
    /// Gets or sets the heading highlight brush.
    /// </summary>
    protected Brush HeadingHighlightBrush { get; private set; }

    /// <summary>
    /// Gets or sets the heading highlight grey brush.
    /// </summary>
    protected Brush HeadingHighlightGreyBrush { get; private set; }

    /// <summary>
    /// Gets or sets the heading highlight semi grey brush.
    /// </summary>
    protected Brush HeadingHighlightSemiGreyBrush { get; private set; }

    /// <summary>
    /// Gets or sets the heading mouse over brush.
    /// </summary>
    protected Brush HeadingMouseOverBrush { get; private set; }

    /// <summary>
    /// Gets the height of each group or item in pixels.
    /// </summary>
    protected virtual int ItemHeight
    {
      get
      {
        return 20;
      }
    }

    /// <summary>
    /// Gets or sets the item highlight brush.
    /// </summary>
    protected Brush ItemHighlightBrush { get; private set; }

    /// <summary>
    /// Gets or sets the recursive grouping list box.
    /// </summary>
    protected RecursiveGroupingListBox ListBox { get; private set; }

    /// <summary>
    /// Gets or sets the mouse location.
    /// </summary>
    protected Point MouseLocation { get; set; }

    /// <summary>
    /// Gets or sets the hot track brush.
    /// </summary>
    protected Brush MouseOverBrush { get; private set; }

    /// <summary>
    /// Gets or sets the off screen bitmap used to render the item.
    /// </summary>
    protected Bitmap OffScreenBuffer { get; private set; }

    /// <summary>
    /// Gets or sets the off screen graphics used to render the item.
    /// </summary>
    protected Graphics OffScreenGraphics { get; private set; }

    /// <summary>
    /// Gets or sets the semi grey font brush.
    /// </summary>
    protected Brush SemiGreyFontBrush { get; private set; }

    /// <summary>
    /// Gets or sets the separator brush.
    /// </summary>
    protected Brush SeparatorBrush { get; private set; }

    /// <summary>
    /// Gets or sets the tick image.
    /// </summary>
    protected Image TickImage { get; set; }

    /// <summary>
    /// Gets or sets the yellow crosses.
    /// </summary>
    protected Image YellowCross { get; set; }

    /// <summary>
    /// Gets or sets the yellow ticks.
    /// </summary>
    protected Image YellowTick { get; set; }

    /// <summary>
    /// Gets the click action from the specified list item.
    /// </summary>
    /// <param name="item">The item the click action is defined by.</param>
    /// <param name="bounds">The bounds of the item.</param>
    /// <returns>Click action of the specified item.</returns>
    public virtual ItemClickAction GetClickAction(RecursiveGroupingListItem item, Rectangle bounds)
    {
      // Depth starts at -1 so that the item itself is not counted. A top-level item gets 0 and its
      // grandchild gets 2. Each level indents by 16 px.
      int indentWidth = -1;

      RecursiveGroupingListItem parent = item;
      while(parent != null)
      {
        parent = parent.Parent;
        indentWidth++;
      }

      int indentLeft = indentWidth * 16;

      // The X position comes from the last OnMouseMove, not from the click event itself.
      int x = this.MouseLocation.X;

      var group = item as RecursiveGroupingListGroup;
      if(group != null)
      {
        // These hit zones are the 16 px tick (width - 40 .. width - 24) and cross (width - 20 ..
        // width - 4). They must stay in step with the image positions used in DrawCheckBox.
        int width = this.OffScreenBuffer.Width;
        if(this.ListBox.CheckBoxes && group.Checkable && x >= width - 40 && x <= width - 24)
        {
          return ItemClickAction.CheckAll;
        }

        if(this.ListBox.CheckBoxes && group.Checkable && x >= width - 20 && x <= width - 4)
        {
          return ItemClickAction.UncheckAll;
        }

        // Anywhere else on a group row folds or unfolds the group.
        return ItemClickAction.ToggleState;
      }

      var leaf = item as RecursiveGroupingListLeaf;
      if(leaf != null)
      {
        var owner = leaf.Parent as RecursiveGroupingListGroup;
        // The check circle is drawn at indent + 10 with a 12 px diameter. The clickable zone,
        // indent + 8 .. indent + 24, is slightly wider than the circle.
        if(this.ListBox.CheckBoxes && owner != null && owner.Checkable && x >= indentLeft + 8 && x <= indentLeft + 24)
        {
          return ItemClickAction.ToggleCheck;
        }
      }

      return ItemClickAction.None;
    }

    /// <summary>
    /// Called by RecursiveGroupingListBox.OnMouseLeave();
    /// </summary>
    internal void OnMouseLeave()
    {
      // The previously hot row is repainted so its hover highlight is removed. -1 means no row is
      // hot.
      if(this.CurrentHotTrackItem >= 0)
      {
        this.ListBox.Modified(this.CurrentHotTrackItem);
      }

      this.CurrentHotTrackItem = -1;
    }

    /// <summary>
    /// Called by RecursiveGroupingListBox.OnMouseMove().
    /// </summary>
    internal void OnMouseMove(int itemIndex, Point point)
    {
      // Both the row being left and the row being entered are marked modified, so each is redrawn
      // with the correct hover state.
      if(this.CurrentHotTrackItem != itemIndex)
      {
        if(this.CurrentHotTrackItem >= 0)
        {
          this.ListBox.Modified(this.CurrentHotTrackItem);
        }

        this.CurrentHotTrackItem = itemIndex;
        this.ListBox.Modified(this.CurrentHotTrackItem);
      }

      // Tick and cross hover tracking applies only to group rows. Leaf rows keep just the
      // row-level hot-track.
      var group = this.ListBox.Items.GetItemAtIndex(this.CurrentHotTrackItem)
        as RecursiveGroupingListGroup;

      if(group != null)
      {
        // The tick and the cross need to glow blue when hovered over.
        Rectangle bounds = this.ListBox.GetItemRect(itemIndex);
        int width = bounds.Width;

        // Is the mouse hovering the Tick?
        if(point.X >= width - 40 && point.X <= width - 24)
        {
          // We are not already hovering the Tick.
          if(!this._tickHighlighted)
          {
            this._tickHighlighted = true;
            this._crossHighlighted = false;
            this.ListBox.Modified(this.CurrentHotTrackItem);
          }

          // If the previous hover was on the cross, both flags are cleared and the row is
          // repainted.
          if(this._crossHighlighted)
          {
            this._tickHighlighted = false;
            this._crossHighlighted = false;
            this.ListBox.Modified(this.CurrentHotTrackItem);
          }
        }
        else if(point.X >= width - 20 && point.X <= width - 4)
        {
          // We are not already hovering the Cross.
          if(!this._crossHighlighted)
          {
            this._tickHighlighted = false;
            this._crossHighlighted = true;
            this.ListBox.Modified(this.CurrentHotTrackItem);
          }

          if(this._tickHighlighted)
          {
            this._tickHighlighted = false;
            this._crossHighlighted = false;
            this.ListBox.Modified(this.CurrentHotTrackItem);
          }
        }
        else if(this._tickHighlighted || this._crossHighlighted)
        {
          this._tickHighlighted = false;
          this._crossHighlighted = false;
          this.ListBox.Modified(this.CurrentHotTrackItem);
        }
      }

      // The location is stored last. GetClickAction and DrawCheckBox read it on the next click or
      // paint.
      this.MouseLocation = point;
    }

    /// <summary>
    /// Renders the specified item using the specified graphics.
    /// </summary>
    /// <param name="item">The item to be rendered.</param>
    /// <param name="graphics">The graphics to render within.</param>
    /// <param name="bounds">The bounds of the item.</param>
    /// <param name="itemIndex">The line index in the list.</param>
    /// <param name="selected">Whether the item is selected or not.</param>
    /// <param name="focusRect">Whether the item has the focus rectangle or not.</param>
    internal void RenderItem(
      RecursiveGroupingListItem item,
      Graphics graphics,
      Rectangle bounds,
      int itemIndex,
      bool selected,
      bool focusRect)
    {
      // A null item or null graphics draws nothing rather than throwing.
      if(graphics == null || item == null)
      {
        return;
      }

      int indentWidth = -1;

      RecursiveGroupingListItem parent = item;
      while(parent != null)
      {
        parent = parent.Parent;
        indentWidth++;
      }

      // actualBounds shifts the row right by 16 px per depth level and narrows it by the same
      // amount. At depth 2 a 300 px row starts 32 px in and is 268 px wide.
      var actualBounds = new Rectangle(
        bounds.Left + (indentWidth * 16),
        bounds.Top,
        bounds.Width - (indentWidth * 16),
        bounds.Height);

      var group = item as RecursiveGroupingListGroup;
      if(group != null)
      {
        this.RenderGroup(group, graphics, bounds, actualBounds, itemIndex);
        return;
      }

      var leaf = item as RecursiveGroupingListLeaf;
      if(leaf != null)
      {
        // Leaves receive only the indent in pixels, because they draw at buffer origin plus that
        // offset.
        this.RenderLeaf(leaf, graphics, bounds, actualBounds.Left - bounds.Left, itemIndex, selected, focusRect);
      }
    }

    /// <summary>
    /// Creates the brushes for later use.
    /// </summary>
    protected virtual void CreateBrushes()
    {
      // Each brush is disposed before it is replaced. This method runs on every resize and every
      // colour change, so skipping the disposal would leak GDI objects.
      if(this.ItemHighlightBrush != null)
      {
        this.ItemHighlightBrush.Dispose();
      }

      this.ItemHighlightBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        ColorHelper.Lighten(SystemColors.Highlight, 64),
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      // A null HeadingColor falls back to the default heading colour.
      Color headingColour = this._headingColour.HasValue ?
        this._headingColour.Value : ColorTranslator.FromHtml("#B4CAEA");

      if(this.HeadingHighlightBrush != null)
      {
        this.HeadingHighlightBrush.Dispose();
      }

      this.HeadingHighlightBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        headingColour,
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      if(this.HeadingHighlightGreyBrush != null)
      {
        this.HeadingHighlightGreyBrush.Dispose();
      }

      // Saturation 0 gives a fully grey variant of the heading colour; 0.3 gives a partly grey
      // one. These are used when all or some of a group's leaves are greyed.
      this.HeadingHighlightGreyBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        ColorHelper.Saturate(headingColour, 0.0f),
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      if(this.HeadingHighlightSemiGreyBrush != null)
      {
        this.HeadingHighlightSemiGreyBrush.Dispose();
      }

      this.HeadingHighlightSemiGreyBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        ColorHelper.Saturate(headingColour, 0.3f),
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      if(this.HeadingMouseOverBrush != null)
      {
        this.HeadingMouseOverBrush.Dispose();
      }

      this.HeadingMouseOverBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),

         (this._headingHighlightColour.HasValue ? this._headingHighlightColour.Value : ColorTranslator.FromHtml("#D9DDEE")),
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      if(this.MouseOverBrush != null)
      {
        this.MouseOverBrush.Dispose();
      }

      // This is a translucent black fading to transparent. It is drawn over the normal background,
      // so it darkens whatever is underneath.
      this.MouseOverBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        Color.FromArgb(16, Color.Black),
        Color.Transparent,
        LinearGradientMode.Horizontal);

      if(this.SeparatorBrush != null)
      {
        this.SeparatorBrush.Dispose();
      }

      this.SeparatorBrush = new LinearGradientBrush(
        new Rectangle(
        0,
        0,
        this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
        this.ListBox.Height),
        ColorTranslator.FromHtml("#7A96DF"),
        this.ListBox.BackColor,
        LinearGradientMode.Horizontal);

      Color fontColour = ColorTranslator.FromHtml("#316AC5");

      if(this.FontBrush != null)
      {
        this.FontBrush.Dispose();
      }

      this.FontBrush = new SolidBrush(fontColour);

      if(this.SemiGreyFontBrush != null)
      {
        this.SemiGreyFontBrush.Dispose();
      }

      this.SemiGreyFontBrush = new SolidBrush(ColorHelper.Saturate(fontColour, 0.3f));

      if(this.GreyFontBrush != null)
      {
        this.GreyFontBrush.Dispose();
      }

      this.GreyFontBrush = new SolidBrush(ColorHelper.Saturate(fontColour, 0.0f));
    }

    /// <summary>
    /// Renders the specified group using the specified graphics.
    /// </summary>
    /// <param name="item">The item to be rendered.</param>
    /// <param name="graphics">The graphics to render within.</param>
    /// <param name="bounds">The bounds of the item.</param>
    /// <param name="actualBounds">The non-indented bounds of the item.</param>
    /// <param name="itemIndex">The line index in the list.</param>
    protected virtual void RenderGroup(
      RecursiveGroupingListGroup item,
      Graphics graphics,
      Rectangle bounds,
      Rectangle actualBounds,
      int itemIndex)
    {
      if(graphics == null || item == null)
      {
        return;
      }

      bool hotTrack = this.CurrentHotTrackItem == itemIndex;

      // While the group is not hovered, its collapsed reporting state is reset to None. The yellow
      // tick and cross are therefore shown only during hover.
      if(!hotTrack)
      {
        // Group isn't being mouse over'd.
        item.CollapsedReportingState = CollapsedGroupItemReportingState.None;
      }

      int boundsWidth = bounds.Width;
      int boundsHeight = bounds.Height;
      int indentLeft = actualBounds.Left - bounds.Left;

      // Draw background.
      this.DrawBackground(item, boundsHeight, boundsWidth, hotTrack);

      // Draw checkbox.
      bool checkableItemHighlighted = false;
      if(this.ListBox.CheckBoxes && item.Checkable)
      {
        // The returned flag tells DrawPlusMinus whether the tick or cross is glowing, so that only
        // one element of the row is highlighted at a time.
        checkableItemHighlighted = this.DrawCheckBox(item, bounds, hotTrack, boundsWidth);
      }

      if(!hotTrack)
      {
        item.CollapsedReportingState = CollapsedGroupItemReportingState.None;
      }

      // Draw foldable indicators.
      int foldableWidth = 0;
      if(item.Foldable)
      {
        // The fold arrow takes 34 px (a 10 px margin plus 24 px) before the image and text.
        foldableWidth = this.DrawPlusMinus(
          item,
          indentLeft,
          checkableItemHighlighted,
          hotTrack);
      }

      int imageWidth = 0;
      Image groupImage = item.Image;
      if(groupImage != null)
      {
        // An 8 px gap is added after the group image.
        imageWidth = groupImage.Width + 8;
        this.OffScreenGraphics.DrawImage(
          groupImage,
          foldableWidth + indentLeft,
          this._itemTopOffset,
          groupImage.Width,
          groupImage.Height);
      }

      // Draw text.
      var bounds2 = new Rectangle(
        foldableWidth + imageWidth + indentLeft,
        this._itemTopOffset + 1,
        boundsWidth - (foldableWidth + imageWidth + indentLeft + (this.ListBox.CheckBoxes && item.Checkable ? 48 : 0)),
        boundsHeight - 1);

      // LeafCount > 0 keeps an empty group from matching the all-greyed case, since 0 == 0 would
      // otherwise make it grey.
      if(item.GreyedCount > 0 && item.GreyedCount < item.LeafCount && item.LeafCount > 0)
      {
        this.OffScreenGraphics.DrawString(
          item.Text,
          this.FontGroupTitle,
          this.SemiGreyFontBrush,
          bounds2);
      }
      else if(item.GreyedCount == item.LeafCount && item.LeafCount > 0)
      {
        this.OffScreenGraphics.DrawString(
          item.Text,
          this.FontGroupTitle,
          this.GreyFontBrush,
          bounds2);
      }
      else
      {
        this.OffScreenGraphics.DrawString(
          item.Text,
          this.FontGroupTitle,
          this.FontBrush,
          bounds2);
      }

      // Checkable groups show a selected-of-total count. Others show an item count, with a
      // separate singular string for exactly one item.
      if(item.Checkable)
      {
        using(var sf = new StringFormat())
        {
          sf.Alignment = StringAlignment.Far;

          this.OffScreenGraphics.DrawString(
            string.Format(
              CultureInfo.InvariantCulture,
              Strings.RecursiveGroupingListBoxRenderer_SelectedCount,
              item.SelectedCount,
              item.LeafCount),
            this.FontGroupSelectedText,
            Brushes.DimGray,
            bounds2,
            sf);
        }
      }
      else
      {
        using(var sf = new StringFormat())
        {
          sf.Alignment = StringAlignment.Far;

          int count = item.LeafCount;

          this.OffScreenGraphics.DrawString(
            count == 1 ?
              Strings.RecursiveGroupingListBoxRenderer_ItemCountSingular :
              string.Format(
                CultureInfo.InvariantCulture,
                Strings.RecursiveGroupingListBoxRenderer_ItemCountPlural,
                count),
            this.FontGroupSelectedText,
            Brushes.DimGray,
            bounds2,
            sf);
        }
      }

      // A 2 px separator is drawn along the bottom of every group row.
      this.OffScreenGraphics.FillRectangle(this.SeparatorBrush, 0, this._itemHeight - 2, this.OffScreenBuffer.Width, 2);

      // Draw offscreen bitmap to screen buffer
      graphics.DrawImage(
        this.OffScreenBuffer,
        bounds.Left,
        bounds.Top,
        boundsWidth,
        boundsHeight);
    }

    /// <summary>
    /// Renders the specified leaf using the specified graphics.
    /// </summary>
    /// <param name="item">The item to be rendered.</param>
    /// <param name="graphics">The graphics to render within.</param>
    /// <param name="bounds">The bounds of the item.</param>
    /// <param name="leftOffset">The left hand offset of the item.</param>
    /// <param name="itemIndex">The line index in the list.</param>
    /// <param name="selected">Whether the item is selected or not.</param>
    /// <param name="focusRect">Whether the item has the focus rectangle or not.</param>
    [SuppressMessage(
      "Microsoft.Usage",
      "CA2233:OperationsShouldNotOverflow",
      MessageId = "leftOffset+8",
      Justification = "No chance of that happening.")]
    [SuppressMessage(
      "Microsoft.Usage",
      "CA2233:OperationsShouldNotOverflow",
      MessageId = "leftOffset+10",
      Justification = "No chance of that happening.")]
    protected virtual void RenderLeaf(
      RecursiveGroupingListLeaf item,
      Graphics graphics,
      Rectangle bounds,
      int leftOffset,
      int itemIndex,
      bool selected,
      bool focusRect)
    {
      if(graphics == null || item == null)
      {
        return;
      }

      bool hotTrack = this.CurrentHotTrackItem == itemIndex;
      int totalLeftOffset = 0;

      // Draw background.
      this.OffScreenGraphics.FillRectangle(
        selected ? this.ItemHighlightBrush : Brushes.White,
        0,
        0,
        this.OffScreenBuffer.Width,
        this.OffScreenBuffer.Height);

      // Draw mouse over background.
      if(hotTrack)
      {
        this.OffScreenGraphics.FillRectangle(
          this.MouseOverBrush,
          0,
          0,
          this.OffScreenBuffer.Width,
          this.OffScreenBuffer.Height);
      }

      if(focusRect)
      {
        this.OffScreenGraphics.DrawRectangle(
          this.DottedPen,
          0,
          0,
          this.OffScreenBuffer.Width - 1,
          this.OffScreenBuffer.Height - 1);
      }

      // Draw checkbox.
      var owner = item.Parent as RecursiveGroupingListGroup;
      // A leaf shows a check circle only when the list has check boxes and its direct parent is a
      // checkable group.
      if(this.ListBox.CheckBoxes && owner != null && owner.Checkable)
      {
        // The caller's smoothing mode is saved here and restored after the anti-aliased circle is
        // drawn. This keeps later image and text drawing unaffected.
        SmoothingMode sm = this.OffScreenGraphics.SmoothingMode;
        this.OffScreenGraphics.SmoothingMode = SmoothingMode.HighQuality;

        this.OffScreenGraphics.FillEllipse(
          Brushes.White,
          leftOffset + 10,
          this._itemTopOffset + 1,
          12,
          12);

        this.OffScreenGraphics.DrawEllipse(
          Pens.DarkGray,
          leftOffset + 10,
          this._itemTopOffset + 1,
          12,
          12);

        this.OffScreenGraphics.SmoothingMode = sm;

        if(item.Checked)
        {
          // The tick image is drawn 2 px left of and 2 px above the circle, so it overlaps the
          // circle's edge.
          this.OffScreenGraphics.DrawImage(
            this.TickImage,
            leftOffset + 8,
            this._itemTopOffset - 1,
            this.TickImage.Width,
            this.TickImage.Height);
        }

        // 28 px is reserved for the check circle column, whether or not the leaf is checked.
        totalLeftOffset += 28;
      }

      // Draw leaf image.
      var itemImage = item.Image;
      if(itemImage != null)
      {
        this.OffScreenGraphics.DrawImage(
          item.Greyed ?
            ImageHelper.GenerateDisabledImage(itemImage) :
            itemImage,
          leftOffset + totalLeftOffset,
          this._itemTopOffset,
          itemImage.Width,
          itemImage.Height);

        totalLeftOffset += itemImage.Width + 4;
      }

      // Draw text.
      using(var sf = new StringFormat())
      {
        // The text stays on one line, and NoClip lets it run past the layout rectangle instead of
        // being cut off.
        sf.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;

        Brush itemBrush = item.Greyed ? Brushes.LightGray : Brushes.Black;

        this.OffScreenGraphics.DrawString(
          item.Text,
          this.FontItemText,
          itemBrush,
          new Rectangle(
          leftOffset + totalLeftOffset,
          this._itemTopOffset + 1,
          this.OffScreenBuffer.Width - (leftOffset + totalLeftOffset),
          this.OffScreenBuffer.Height - 2),
          sf);
      }

      // Draw offscreen bitmap to screen buffer
      graphics.DrawImage(
        this.OffScreenBuffer,
        bounds.Left,
        bounds.Top,
        this.OffScreenBuffer.Width,
        this.OffScreenBuffer.Height);
    }

    private void DrawBackground(
      RecursiveGroupingListGroup item,
      int boundsHeight,
      int boundsWidth,
      bool hotTrack) // Whether the item is hot-tracked or not.
    {
      // The hover colour takes priority over the grey states, but only for foldable groups.
      if(hotTrack && item.Foldable)
      {
        this.OffScreenGraphics.FillRectangle(
          this.HeadingMouseOverBrush,
          0,
          0,
          boundsWidth,
          boundsHeight);
      }
      else if(item.GreyedCount > 0 && item.GreyedCount < item.LeafCount && item.LeafCount > 0)
      {
        this.OffScreenGraphics.FillRectangle(
          this.HeadingHighlightSemiGreyBrush,
          0,
          0,
          boundsWidth,
          boundsHeight);
      }
      else if(item.GreyedCount == item.LeafCount && item.LeafCount > 0)
      {
        this.OffScreenGraphics.FillRectangle(
          this.HeadingHighlightGreyBrush,
          0,
          0,
          boundsWidth,
          boundsHeight);
      }
      else
      {
        this.OffScreenGraphics.FillRectangle(
          this.HeadingHighlightBrush,
          0,
          0,
          boundsWidth,
          boundsHeight);
      }
    }

    private bool DrawCheckBox(
      RecursiveGroupingListGroup item,
      Rectangle bounds,
      bool hotTrack, // Whether the parent item (group) was hot-tracked or not.
      int boundsWidth)
    {
      bool checkableItemHighlighted = false;

      // Draw tick.
      if(item.CollapsedReportingState == CollapsedGroupItemReportingState.SelectedAll)
      {
        this.OffScreenGraphics.DrawImage(
          this.YellowTick,
          boundsWidth - 40,
          this._itemTopOffset);
      }
      else
      {
        // Do we need to highlight the tick?
        if(hotTrack &&
          this.MouseLocation.X >= bounds.Width - 40 &&
          this.MouseLocation.X <= bounds.Width - 24)
        {
          checkableItemHighlighted = true;

          this.OffScreenGraphics.DrawImage(
            this.CircleBlueTick,
            boundsWidth - 40,
            this._itemTopOffset);
        }
        else
        {
          this.OffScreenGraphics.DrawImage(
            this.CircleGreenTick,
            boundsWidth - 40,
            this._itemTopOffset);
        }
      }

      // Draw Cross.
      if(item.CollapsedReportingState == CollapsedGroupItemReportingState.SelectedNone)
      {
        this.OffScreenGraphics.DrawImage(
          this.YellowCross,
          boundsWidth - 20,
          this._itemTopOffset);
      }
      else
      {
        // Do we need to highlight the Cross.
        if(hotTrack &&
          this.MouseLocation.X >= boundsWidth - 20 &&
          this.MouseLocation.X <= boundsWidth - 4)
        {
          checkableItemHighlighted = true;
          this.OffScreenGraphics.DrawImage(
            this.CircleBlueClose,
            boundsWidth - 20,
            this._itemTopOffset);
        }
        else
        {
          this.OffScreenGraphics.DrawImage(
            this.CircleRedClose,
            boundsWidth - 20,
            this._itemTopOffset);
        }
      }

      // True if either the tick or the cross was drawn in its blue hover form.
      return checkableItemHighlighted;
    }

    private int DrawPlusMinus(
      RecursiveGroupingListGroup item,
      int indentLeft,
      bool checkableItemHighlighted, // Whether the tick or the cross are highlighted.
      bool hotTrack) // Whether the parent item (group) was hot-tracked or not.
    {
      Image plusMinus;

      // Folded groups show a right arrow and unfolded groups a down arrow. The arrow turns green
      // only when the row is hovered and neither button is glowing.
      if(item.State == GroupState.Folded)
      {
        // If hot-tracked but the tick/cross isn't highlighted then highlight the foldable indicator.
        if(hotTrack && !checkableItemHighlighted)
        {
          plusMinus = this.CircleGreenRight;
        }
        else
        {
          plusMinus = this.CircleTealRight;
        }
      }
      else
      {
        if(hotTrack && !checkableItemHighlighted)
        {
          plusMinus = this.CircleGreenDown;
        }
        else
        {
          plusMinus = this.CircleTealDown;
        }
      }

      this.OffScreenGraphics.DrawImage(
        plusMinus,
        indentLeft + 10,
        this._itemTopOffset);

      // The width consumed is 10 px of left margin plus a 24 px slot for the arrow.
      return 10 + 24;
    }

    private void ListBoxResize(object sender, EventArgs e)
    {
      // A list box too narrow for a positive buffer width, or with zero height, is skipped because
      // a Bitmap cannot be created with a zero or negative width or height.
      if(this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11) > 0 && this.ListBox.Height > 0)
      {
        if(this.OffScreenBuffer != null)
        {
          this.OffScreenBuffer.Dispose();
        }

        if(this.OffScreenGraphics != null)
        {
          this.OffScreenGraphics.Dispose();
        }

        // The buffer is one row tall and as wide as the client area minus the vertical scroll bar
        // and an 11 px margin. Every row is drawn into it and then copied to the screen.
        this.OffScreenBuffer = new Bitmap(
          this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11),
          this._itemHeight,
          this.ListBox.CreateGraphics());

        this.OffScreenGraphics = Graphics.FromImage(this.OffScreenBuffer);

        // The gradient brushes share the buffer's width, so they are rebuilt whenever the size
        // changes.
        this.CreateBrushes();

        if(this.ListBox.Columns.Count > 0)
        {
          // The single column is stretched to the buffer width, so a row's bounds match the
          // off-screen image.
          this.ListBox.Columns[0].Width =
            this.ListBox.Width - (SystemInformation.VerticalScrollBarWidth + 11);
        }

        this.ListBox.Invalidate();
      }
    }
  }
}
