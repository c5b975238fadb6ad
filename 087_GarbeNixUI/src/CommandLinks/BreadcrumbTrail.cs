/*
 * Draws a horizontal trail of chevron-shaped crumbs, one for each added item, and lets the user
 * jump back to an earlier crumb. Add, Clear, resizing and font changes all run DoLayout, which
 * measures each item and builds the paths and rectangles that OnPaint draws. Mouse moves mark the
 * crumb under the cursor as hot, except the last one, and restart a hover timer that later shows
 * that crumb's tooltip. A click on a hot crumb raises Trackback with its item and then removes
 * every item after it, so that crumb becomes the last.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.UI.ToolTip;
using GarbeNix.UI.Wizard;

namespace GarbeNix.UI.CommandLinks
{
    public sealed class BreadcrumbTrail : Control, IEnumerable<BreadcrumbTrailItem>
    {
        private const float CornerRadius = 6f;
        private const int CrumbInnerPadding = 6;
        private const int ImageToTextPadding = 4;
        private const int InterCrumbPadding = 4;
        /// <summary>
        /// Rebuilt by every DoLayout; entry i always describes _breads[i], which is what lets mouse
        /// handlers map a display index back to an item.
        /// </summary>
        private readonly List<DisplayItem> _displayItems = new List<DisplayItem>();
        private readonly ChunkTabsColorScheme _defaultColors = new ChunkyTabsDefaultColorScheme();
        private readonly List<BreadcrumbTrailItem> _breads = new List<BreadcrumbTrailItem>();
        /// <summary>
        /// Line height measured during layout, used to size and vertically centre every crumb's
        /// text rectangle.
        /// </summary>
        private float _fontHeight;
        /// <summary>
        /// Hover delay before a tooltip appears; it is restarted on each hot-state change and stops
        /// itself after one tick.
        /// </summary>
        private Timer _toolTipTimer;
        private ToolTipWindow _toolTipWindow;

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Timer enabled / disabled as necessary.")]
        public BreadcrumbTrail()
        {
            Font = new Font("Segoe UI", 8.5f);
            DoubleBuffered = true;

            // 500 ms hover delay; the timer stays disabled until the mouse changes which crumb is
            // hot.
            _toolTipTimer = new Timer { Interval = 500, Enabled = false };
            _toolTipTimer.Tick += ToolTipTimerTick;
        }

        public event EventHandler<BreadcrumbTrailTrackbackEventArgs> Trackback;

        public BreadcrumbTrailItem LastItem
        {
            // Returns null on an empty trail.
            get  { return _breads.Count > 0 ? _breads[_breads.Count - 1] : null;  }
        }

        public void Add(BreadcrumbTrailItem item)
        {
            _breads.Add(item);
            // Layout runs at once so the display list stays index-aligned with _breads before the
            // next mouse event or paint.
            DoLayout();

            Invalidate();
        }

        public void Clear()
        {
            _breads.Clear();
            DoLayout();

            Invalidate();
        }

        IEnumerator<BreadcrumbTrailItem> IEnumerable<BreadcrumbTrailItem>.GetEnumerator()
        {
            return _breads.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _breads.GetEnumerator();
        }

        protected override void Dispose(bool disposing)
        {
            // Each resource is nulled after release, so a second Dispose call skips it.
            if (_toolTipTimer != null)
            {
                _toolTipTimer.Tick -= ToolTipTimerTick;
                _toolTipTimer.Dispose();
                _toolTipTimer = null;
            }

            if (_toolTipWindow != null)
            {
                _toolTipWindow.Dispose();
                _toolTipWindow = null;
            }

            // Releases each crumb's GraphicsPath.
            _displayItems.Each(x => x.Dispose());
            _displayItems.Clear();

            base.Dispose(disposing);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            // Text widths and line height depend on the font, so every crumb is re-measured.
            DoLayout();

            base.OnFontChanged(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // Uses the hot flag set by OnMouseMove rather than e.Location, so a click only counts
            // when a prior move has marked a crumb; the last crumb is never hot and so cannot be
            // clicked.
            for (int i = 0; i < _displayItems.Count; i++)
            {
                DisplayItem displayItem = _displayItems[i];

                if (displayItem.IsHot)
                {
                    // Raised before the trail is cut, so handlers see the full trail, and
                    // _breads[i] matches display item i because layout builds them in the same
                    // order.
                    Trackback.Raise(this, new BreadcrumbTrailTrackbackEventArgs(_breads[i]));

                    // Drops every item after the clicked one; for a trail of 5 where index 1 is
                    // clicked, indices 4, 3 and 2 go and 2 items remain.
                    while (_breads.Count > i + 1)
                    {
                        _breads.RemoveAt(i + 1);
                    }

                    DoLayout();
                    Invalidate();
                    break;
                }
            }

            base.OnMouseClick(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            bool hotChanged = false;
            
            // Clears the first hot crumb found and stops, then repaints only if a hot flag
            // actually changed.
            foreach (var displayItem in _displayItems.Where(displayItem => displayItem.IsHot))
            {
                hotChanged = true;
                displayItem.IsHot = false;
                break;
            }

            if (hotChanged)
                Invalidate();

            HideToolTip();
            base.OnMouseLeave(e);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "MouseEventArgs is never null according to R#.")]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            bool hotChanged = false;

            for (int i = 0; i < _displayItems.Count; i++)
            {
                DisplayItem displayItem = _displayItems[i];
                // The last crumb is excluded from hover, so it is never highlighted, never raises
                // Trackback and never shows a tooltip.
                bool nowHot = displayItem.ContainsPoint(e.Location) && i < _displayItems.Count - 1;

                if (displayItem.IsHot != nowHot)
                    hotChanged = true;

                displayItem.IsHot = nowHot;
            }

            if (hotChanged)
            {
                HideToolTip();

                // Toggling off and on restarts the 500 ms interval, so the tooltip waits until the
                // hot crumb has stayed the same for that long; if nothing is hot the later tick
                // shows nothing.
                _toolTipTimer.Enabled = false; // restart the timer
                _toolTipTimer.Enabled = true;

                Invalidate();
            }
            base.OnMouseMove(e);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // Builds the layout lazily if nothing has been laid out yet.
            if (_displayItems.Count == 0)
                DoLayout();

            Graphics g = e.Graphics;
            g.Clear(BackColor);

            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var sf = new StringFormat())
            {
                for (int i = 0; i < _displayItems.Count; i++)
                {
                    DisplayItem displayItem = _displayItems[i];
                    bool isLast = i == _displayItems.Count - 1;

                    // The two black colours only satisfy the constructor; InterpolationColors
                    // below replaces them, and the vertical gradient spans the whole control
                    // height rather than one crumb.
                    using (var brush = new LinearGradientBrush(ClientRectangle, Color.Black, Color.Black, LinearGradientMode.Vertical))
                    {
                        var colorBlend = new ColorBlend();

                        // The last crumb uses the selected scheme plus a highlight band over the
                        // bottom tenth; other crumbs use the hover or normal scheme with a flat
                        // middle between 25% and 75%.
                        if (isLast)
                        {
                            colorBlend.Positions = new[] { 0f, .25f, .75f, .85f, .9f, 1f };
                            colorBlend.Colors = new[] { _defaultColors.ButtonSelectedGradientBegin, _defaultColors.ButtonSelectedGradientMiddle, _defaultColors.ButtonSelectedGradientMiddle, _defaultColors.ButtonSelectedGradientEnd, _defaultColors.ButtonSelectedHighlight, _defaultColors.ButtonSelectedHighlight };
                        }
                        else if (displayItem.IsHot)
                        {
                            colorBlend.Positions = new[] { 0f, .25f, .75f, 1f };
                            colorBlend.Colors = new[] { _defaultColors.ButtonHoverGradientBegin, _defaultColors.ButtonHoverGradientMiddle, _defaultColors.ButtonHoverGradientMiddle, _defaultColors.ButtonHoverGradientEnd };
                        }
                        else
                        {
                            colorBlend.Positions = new[] { 0f, .25f, .75f, 1f };
                            colorBlend.Colors = new[] { _defaultColors.ButtonGradientBegin, _defaultColors.ButtonGradientMiddle, _defaultColors.ButtonGradientMiddle, _defaultColors.ButtonGradientEnd };
                        }

                        brush.InterpolationColors = colorBlend;
                        g.FillPath(brush, displayItem.Path);
                    }

                    g.DrawPath(Pens.DimGray, displayItem.Path);

                    if (displayItem.Image != null)
                    {
                        PointF location = displayItem.ImageRect.Location;
                        // Drawn at the image's own pixel size from the top-left of ImageRect, with
                        // the position truncated to whole pixels.
                        g.DrawImage(displayItem.Image, new Rectangle((int)location.X, (int)location.Y, displayItem.Image.Width, displayItem.Image.Height), new Rectangle(0, 0, displayItem.Image.Width, displayItem.Image.Height), GraphicsUnit.Pixel);   
                    }

                    // When layout has shrunk AllowedTextWidth below the measured width, the text
                    // is cut with an ellipsis to fit TextRect.
                    sf.Trimming = StringTrimming.EllipsisPath;
                    g.DrawString(displayItem.Text, Font, Brushes.Blue, displayItem.TextRect, sf);
                }
            }

            base.OnPaint(e);
        }

        protected override void OnResize(EventArgs e)
        {
            // Crumb shapes depend on both width and height, so every resize rebuilds them.
            DoLayout();

            base.OnResize(e);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "System.Drawing.Graphics.MeasureString(System.String,System.Drawing.Font)", Justification = "String measurement.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned by nested class.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "yT", Justification = "Test string.")]
        private void DoLayout()
        {
            var metrics = new List<BreadcrumbTrailTrackbackMetric>();
            float chevronHeight, chevronWidth, imageMargin, textHeight;
            float totalChevronPixels, totalPadding, xStart;
            float imageExtent = 0;
            float textExtent = 0;
            float imagePadding = 0;
            float padding;

            // For a control 25 pixels high this gives chevronHeight 12, the half height and depth
            // of the point, and chevronWidth 24, the full crumb height from y 0 to 24.
            chevronHeight = (ClientRectangle.Height - 1) / 2f;
            chevronWidth = ClientRectangle.Height - 1f;

            using (var graphics = CreateGraphics())
            {
                // Only the height of this sample is used, as the line height for every crumb.
                SizeF textSize = graphics.MeasureString("yT", Font);
                _fontHeight = textSize.Height;

                metrics.AddRange(_breads.Select(item => new BreadcrumbTrailTrackbackMetric(item.Title, item.Glyph, graphics, Font, item.Tooltip, item.ToolTipImage)));
            }
            imageExtent =0;
            imagePadding = 0;
            textExtent =0;
            // Fixed space: gaps between crumbs, inner padding per crumb, a chevron depth per
            // crumb, image widths and image-to-text gaps.
            padding = (metrics.Count - 1) * InterCrumbPadding;
            imageMargin = metrics.Count * CrumbInnerPadding;
            totalChevronPixels = metrics.Count * chevronHeight;

            foreach(var metric in metrics)
            {
                textExtent += metric.AllowedTextWidth;
                imageExtent += metric.ImageWidth;

                if (metric.Image != null)
                    imagePadding += ImageToTextPadding;

            }

            // What remains of the client width for text; when it is less than the summed text
            // widths, the texts are shrunk.
            totalPadding = ClientRectangle.Width - (imageExtent + imagePadding + padding + totalChevronPixels + imageMargin);

            if (totalPadding < textExtent)
            {
                // Crumbs narrower than an even share keep their full text and give up their width;
                // the rest share what is left in proportion to their full widths. Example: 300
                // left, widths 50, 200, 250, share 100; the 50 stays, 250 remains, growing 450,
                // ratio 1.8, giving about 111 and 139, which sum to 250.
                var maxEven = totalPadding / metrics.Count;
                float growing = 0;
                float totalEvenWidth = totalPadding;
                var growItems = new List<BreadcrumbTrailTrackbackMetric>();
                
                foreach (var metric in metrics)
                {
                    if(metric.FullTextWidth < maxEven)
                       totalEvenWidth -= metric.FullTextWidth;
                    else
                    {
                        growItems.Add(metric);
                        growing += metric.FullTextWidth;
                    }
                }

                // Both guards skip shrinking when the ratio would divide by zero or be zero.
                if (Math.Abs(totalPadding) > float.Epsilon)
                {
	                float percentGrowth = growing/totalEvenWidth;
	                if (Math.Abs(percentGrowth) > float.Epsilon)
	                {
		                foreach (var metric in growItems)
		                {
			                metric.AllowedTextWidth = metric.FullTextWidth/percentGrowth;
		                }
	                }
                }
                
            }

            _displayItems.Clear();
            // Top offset that centres a line of _fontHeight inside a crumb of height chevronWidth.
            textHeight = (chevronWidth - _fontHeight)/2f;
            xStart = 0;

            for (int i = 0; i < metrics.Count; i++)
            {
                //metric is one breadcrumb
                BreadcrumbTrailTrackbackMetric metric = metrics[i];

                var path = new GraphicsPath();
                // Crumb body width: allowed text plus inner padding, image width and, with an
                // image, the image gap; later crumbs add one chevron depth because their left
                // notch takes that much space.
                float width = metric.AllowedTextWidth + CrumbInnerPadding + metric.ImageWidth;

                if (metric.Image != null)
                    width += ImageToTextPadding;

                // no chevron on first item
                if (i > 0)
                    width += chevronHeight;

                // Traces clockwise: the top edge, a rounded corner, down the diagonal to the point
                // at mid-height chevronHeight past the body width, back down to the bottom edge,
                // each corner rounded over CrumbInnerPadding.
                path.AddLine(xStart + CrumbInnerPadding, 0, xStart + width - CrumbInnerPadding, 0);
                path.AddBezier(xStart + width - CrumbInnerPadding, 0, xStart + width, 0, xStart + width, 0, xStart + width + CrumbInnerPadding, CrumbInnerPadding);
                path.AddLine(xStart + width + CrumbInnerPadding, CrumbInnerPadding, xStart + width + chevronHeight - CrumbInnerPadding, chevronHeight - CrumbInnerPadding);
                path.AddBezier(xStart + width + chevronHeight - CrumbInnerPadding, chevronHeight - CrumbInnerPadding, xStart + width + chevronHeight, chevronHeight, xStart + width + chevronHeight, chevronHeight, xStart + width + chevronHeight - CrumbInnerPadding, chevronHeight + CrumbInnerPadding);
                path.AddLine(xStart + width + chevronHeight - CrumbInnerPadding, chevronHeight + CrumbInnerPadding, xStart + width + CrumbInnerPadding, chevronWidth - CrumbInnerPadding);
                path.AddBezier(xStart + width + CrumbInnerPadding, chevronWidth - CrumbInnerPadding, xStart + width, chevronWidth, xStart + width, chevronWidth, xStart + width - CrumbInnerPadding, chevronWidth);
                path.AddLine(xStart + width - CrumbInnerPadding, chevronWidth, xStart + CrumbInnerPadding, chevronWidth);

                // first item is different than the rest, hence the conditionals
                if (i == 0)
                {
                    // The first crumb closes with a straight, round-cornered left edge.
                    path.AddBezier(xStart + CrumbInnerPadding, chevronWidth, xStart, chevronWidth, xStart, chevronWidth, xStart, chevronWidth - CrumbInnerPadding);
                    path.AddLine(xStart, chevronWidth - CrumbInnerPadding, xStart, CrumbInnerPadding);
                    path.AddBezier(xStart, CrumbInnerPadding, xStart, 0, xStart, 0, xStart + CrumbInnerPadding, 0);
                }
                else
                {
                    // Later crumbs close with a notch reaching chevronHeight to the right at
                    // mid-height, shaped to take the previous crumb's point.
                    path.AddBezier(xStart + CrumbInnerPadding, chevronWidth, xStart, chevronWidth, xStart, chevronWidth, xStart + CrumbInnerPadding, chevronWidth - CrumbInnerPadding);
                    path.AddLine(xStart + CrumbInnerPadding, chevronWidth - CrumbInnerPadding, xStart + chevronHeight - CrumbInnerPadding, chevronHeight + CrumbInnerPadding);
                    path.AddBezier(xStart + chevronHeight - CrumbInnerPadding, chevronHeight + CrumbInnerPadding, xStart + chevronHeight, chevronHeight, xStart + chevronHeight, chevronHeight, xStart + chevronHeight - CrumbInnerPadding, chevronHeight - CrumbInnerPadding);
                    path.AddLine(xStart + chevronHeight - CrumbInnerPadding, chevronHeight - CrumbInnerPadding, xStart + CrumbInnerPadding, CrumbInnerPadding);
                    path.AddBezier(xStart + CrumbInnerPadding, CrumbInnerPadding, xStart, 0, xStart, 0, xStart + CrumbInnerPadding, 0);
                }

                path.CloseFigure();

                // Image is centred vertically in the crumb and placed after the notch and inner
                // padding; crumbs without an image get an empty rectangle that OnPaint never uses.
                RectangleF imgpath = metric.Image != null
                                            ?
                                            new RectangleF(xStart + (i != 0 ? chevronHeight : 0) + CrumbInnerPadding, (int)((chevronWidth - metric.Image.Height) / 2) + 1, metric.Image.Width, metric.Image.Height)
                                            : new RectangleF();

                // The text rectangle starts after the notch, padding, image and image gap, and is
                // exactly AllowedTextWidth wide so the painter trims to the shrunk width.
                _displayItems.Add(new DisplayItem(path, imgpath,
                    new RectangleF(xStart + (i != 0 ? chevronHeight : 0) + CrumbInnerPadding + metric.ImageWidth + (metric.Image != null ? ImageToTextPadding : 0), textHeight +1,
                    metric.AllowedTextWidth, _fontHeight), metric.Image, metric.Text, metric.ToolTip, metric.ToolTipImage));
                // The next crumb starts InterCrumbPadding past this body, so its notch nests
                // around this crumb's point with that gap between them.
                xStart += width + InterCrumbPadding;
            }
        }

        private void HideToolTip()
        {
            // The window is disposed, not kept, so each show creates a fresh one.
            if (_toolTipWindow != null)
            {
                _toolTipWindow.Hide();
                _toolTipWindow.Dispose();
                _toolTipWindow = null;
            }
        }

        private void ShowToolTip()
        {
            HideToolTip();

            // Only the first hot crumb is considered; if it has no tooltip text, nothing is shown
            // even when another crumb would have one.
            foreach (DisplayItem di in _displayItems.Where(displayItem => displayItem.IsHot))
            {
                if (!string.IsNullOrEmpty(di.ToolTip))
                {
                    // Placed at the cursor's screen X and at the top edge of this control in
                    // screen coordinates.
                    _toolTipWindow = ToolTipWindowFactory.CreateTextToolTip(di.ToolTip, this, new Point(Cursor.Position.X, PointToScreen(new Point(0, 0)).Y), di.ToolTipImage, 5000, null, false, true);
                    _toolTipWindow.Show();
                }

                break;
            }
        }

        private void ToolTipTimerTick(object sender, EventArgs e)
        {
            ShowToolTip();
            // Disabled after one show, so the tooltip appears once per hover change rather than
            // every 500 ms.
            _toolTipTimer.Enabled = false;
        }

        /// <summary>
        /// Measured sizes for one item during a single layout pass; FullTextWidth is fixed at
        /// measurement, while AllowedTextWidth starts equal to it and may only be lowered by the
        /// shrinking step.
        /// </summary>
        private sealed class BreadcrumbTrailTrackbackMetric
        {
            public BreadcrumbTrailTrackbackMetric(string text, Image image, Graphics g, Font f, string toolTip, Image toolTipImage)
            {
                Text = text;
                SizeF textSize = g.MeasureString(text, f);

                FullTextWidth = textSize.Width;
                AllowedTextWidth = FullTextWidth;

                Image = image;

                if (Image != null)
                    ImageWidth = image.Width;

                ToolTip = toolTip;
                ToolTipImage = toolTipImage;
            }

            public float AllowedTextWidth { get; set; }

            public float FullTextWidth { get; private set; }

            public Image Image { get; private set; }

            /// <summary>
            /// Stays 0 when the item has no image, so width sums need no null check.
            /// </summary>
            public int ImageWidth { get; private set; }

            public string Text { get; private set; }

            public string ToolTip { get; private set; }

            public Image ToolTipImage { get; private set; }
        }

        /// <summary>
        /// Painted geometry and content of one crumb, owning its GraphicsPath; IsHot is the only
        /// state changed after construction.
        /// </summary>
        private sealed class DisplayItem : IDisposable
        {
            public DisplayItem(GraphicsPath path, RectangleF imageRect, RectangleF textRect, Image image, string text, string toolTip, Image toolTipImage)
            {
                Path = path;
                ImageRect = imageRect;
                TextRect = textRect;
                Image = image;
                Text = text;
                ToolTip = toolTip;
                ToolTipImage = toolTipImage;
            }

            ~DisplayItem()
            {
                Dispose(false);
            }

            public Image Image { get; private set; }

            public RectangleF ImageRect { get; private set; }

            public bool IsHot { get; set; }

            public GraphicsPath Path { get; private set; }

            public string Text { get; private set; }

            public RectangleF TextRect { get; private set; }

            public string ToolTip { get; private set; }

            public Image ToolTipImage { get; private set; }

            public bool ContainsPoint(Point p)
            {
                // Hit test against the chevron path itself, so the notch and the gaps between
                // crumbs do not count; once disposed it always returns false.
                return Path != null && Path.IsVisible(p);
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            private void Dispose(bool disposing)
            {
                // The path is managed, so it is released only on explicit Dispose; the finalizer
                // path does nothing here.
                if (disposing && Path != null)
                {
                    Path.Dispose();
                    Path = null;
                }
            }
        }
    }
}
