/*
 * Draws and sizes the rows of an activity list box, one per ActivityState. DrawItem composes each
 * row on an offscreen bitmap: a white background, a panel in the status colour, the time block
 * right-aligned, the title and last status message beside a status icon, and a percentage with a
 * progress bar while a progress-showing activity runs. MeasureItem repeats the same layout
 * arithmetic without drawing, so the list box can give the row the height DrawItem fills.
 * GetTimeText builds the time block for both methods, so the two methods measure the same string.
 */
using ActivityLogs;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Globalization;
using System.Windows.Forms;
using GarbeNix.Common.Helper;

namespace GarbeNix.UI.Activities
{
    /// <summary>
    /// Defines an activity list box renderer.
    /// </summary>
    [Localizable(false)]
    public class ActivityListBoxRenderer : GarbeNix.UI.Lists.GenericSizableListBoxRenderer<ActivityState>
    {
        #region Private Constants

        /// <summary>
        /// Defines the border padding.
        /// </summary>
        private const int BorderPadding = 8;

        /// <summary>
        /// Defines the icon padding.
        /// </summary>
        private const int IconPadding = 8;

        /// <summary>
        /// Defines the icon size.
        /// </summary>
        private const int IconSize = 24;

        /// <summary>
        /// Defines the inter-text padding.
        /// </summary>
        private const int InterTextPadding = 4;

        /// <summary>
        /// Defines the item spacing.
        /// </summary>
        private const int ItemSpacing = 8;

        /// <summary>
        /// Defines the right spacing.
        /// </summary>
        private const int RightSpacing = 8;

        #endregion Private Constants

        #region Public Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityListBoxRenderer"/> class.
        /// </summary>
        public ActivityListBoxRenderer()
        {
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Draws the item.
        /// </summary>
        /// <param name="e">The <see cref="GarbeNix.UI.Events.GenericSizableListBoxDrawItemEventArgs{ActivityState}" /> instance containing the event data.</param>
        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<ActivityState> e)
        {
            // A null argument draws nothing, leaving the row area as the list box left it.
            if (e == null)
            {
                return;
            }

            int availableWidth = e.Bounds.Width;

            // The bitmap is created compatible with the target Graphics at the full row size;
            // everything is drawn into it and copied to the screen in one DrawImage at the end.
            using (Bitmap offscreen = new Bitmap(availableWidth, e.Bounds.Height, e.Graphics))
            {
                using (Graphics offscreenGraphics = Graphics.FromImage(offscreen))
                {
                    // RightSpacing is taken off only after the bitmap is sized, so the coloured
                    // panel stops 8 pixels short of the right edge. The panel is also 8 pixels
                    // shorter than the row, leaving white strips that separate adjacent rows.
                    availableWidth -= RightSpacing;
                    offscreenGraphics.SmoothingMode = SmoothingMode.AntiAlias;
                    offscreenGraphics.TextRenderingHint = TextRenderingHint.AntiAlias;
                    offscreenGraphics.FillRectangle(
                        Brushes.White,
                        0,
                        0,
                        offscreen.Width,
                        offscreen.Height);

                    ActivityState currentItem = e.Item;
                    Color fillColor = currentItem.Status.GetFillColor();
                    // Hot-tracked rows are treated exactly like selected rows, for colour and for
                    // underlining.
                    bool isSelected = (e.State & DrawItemState.Selected) > 0 || (e.State & DrawItemState.HotLight) > 0;

                    if (!isSelected)
                    {
                        // Only unselected rows pass the status colour through Lighten(32);
                        // selected and hot rows keep the full status colour.
                        fillColor = fillColor.Lighten(32);
                    }

                    using (SolidBrush fillBrush = new SolidBrush(fillColor))
                    {
                        offscreenGraphics.FillRectangle(
                            fillBrush,
                            0,
                            0,
                            availableWidth,
                            e.Bounds.Height - RightSpacing);
                    }

                    // The title is always bold; selection adds underlining to both fonts, which
                    // changes their measured widths.
                    using (Font timeFont = new Font(e.Font, isSelected ? FontStyle.Underline : FontStyle.Regular))
                    using (Font titleFont = new Font(e.Font, isSelected ? (FontStyle.Bold | FontStyle.Underline) : FontStyle.Bold))
                    {
                        // Example: a row 400 wide gives availableWidth 392 and textWidth 376, so
                        // the time block may wrap at 188 pixels.
                        int textWidth = availableWidth - 16;
                        string currentMessage = GetTimeText(e.Item);
                        SizeF timeTextSize = e.Graphics.MeasureString(
                            currentMessage,
                            timeFont,
                            textWidth / 2);

                        int timeHeight = (int)timeTextSize.Height;

                        // Continuing the example, a time block 150 wide leaves 376 - 154 = 222
                        // pixels, and removing the icon column below leaves 190 for title and
                        // message.
                        textWidth -= (int)timeTextSize.Width + InterTextPadding;

                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Far;

                            // With far alignment, the x coordinate is the right edge, so the time
                            // text ends 8 pixels inside the coloured panel.
                            offscreenGraphics.DrawString(
                                currentMessage,
                                timeFont,
                                Brushes.White,
                                availableWidth - 8,
                                BorderPadding,
                                sf);
                        }

                        int height = 0;

                        textWidth -= IconSize + IconPadding;

                        SizeF titleTextSize = e.Graphics.MeasureString(
                            currentItem.Title,
                            titleFont,
                            textWidth);

                        // A layout height of zero leaves the height unbounded, so the title wraps
                        // within textWidth and is not clipped vertically.
                        offscreenGraphics.DrawString(
                            currentItem.Title,
                            titleFont,
                            Brushes.White,
                            new RectangleF(
                                BorderPadding + IconPadding + IconSize,
                                BorderPadding,
                                textWidth,
                                0));

                        // The running height places the status message directly below the title
                        // plus InterTextPadding.
                        height += (int)titleTextSize.Height + InterTextPadding;

                        SizeF messageTextSize = e.Graphics.MeasureString(
                            currentItem.LastStatusMessage,
                            timeFont,
                            textWidth);

                        offscreenGraphics.DrawString(
                            currentItem.LastStatusMessage,
                            timeFont,
                            Brushes.White,
                            new RectangleF(
                                BorderPadding + IconPadding + IconSize,
                                BorderPadding + height,
                                textWidth,
                                0));

                        height += (int)messageTextSize.Height;

                        // The text block is as tall as the taller of the time column and the
                        // title-plus-message column; the progress row starts below it.
                        int textHeight = Math.Max(timeHeight, height);

                        if (currentItem.ShowsProgress && currentItem.IsRunning)
                        {
                            string percentageText = String.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_ValuePercentage, currentItem.Progress);
                            SizeF percentageTextSize = e.Graphics.MeasureString(
                                percentageText,
                                timeFont,
                                textWidth);

                            // The progress row sits InterTextPadding below the text block,
                            // measured from the top border.
                            int progressY = BorderPadding + textHeight + InterTextPadding;

                            // Subtracting the measured width and BorderPadding from availableWidth
                            // right-aligns the percentage against the panel's right edge.
                            offscreenGraphics.DrawString(
                                percentageText,
                                titleFont,
                                Brushes.White,
                                availableWidth - (percentageTextSize.Width + BorderPadding),
                                progressY);

                            // The bar runs from the text column to InterTextPadding left of the
                            // percentage, and is as tall as the percentage text.
                            Rectangle progressRectangle = new Rectangle(
                                IconSize + BorderPadding + IconPadding,
                                progressY,
                                availableWidth - (BorderPadding + IconSize + IconPadding + InterTextPadding + BorderPadding + (int)percentageTextSize.Width),
                                (int)percentageTextSize.Height);

                            offscreenGraphics.FillRectangle(
                                Brushes.White,
                                progressRectangle);

                            // At zero progress only the white track is drawn. The inner bar is
                            // inset one pixel on each side and scaled with integer arithmetic,
                            // multiplying before dividing: a track 202 wide at 37 percent gives
                            // (200 * 37) / 100 = 74 pixels.
                            if (currentItem.Progress > 0)
                            {
                                Rectangle progressBarRectangle = new Rectangle(
                                    progressRectangle.Left + 1,
                                    progressRectangle.Top + 1,
                                    (progressRectangle.Width - 2) * currentItem.Progress / 100,
                                    progressRectangle.Height - 2);

                                offscreenGraphics.FillRectangle(
                                    Brushes.Green,
                                    progressBarRectangle);
                            }
                        }

                        // The status icon is drawn last at the top-left corner, scaled to 24 by 24
                        // pixels.
                        offscreenGraphics.DrawImage(
                            currentItem.Status.GetLargeImage(),
                            new Rectangle(
                                BorderPadding,
                                BorderPadding,
                                IconSize,
                                IconSize));
                    }

                    // The finished bitmap is copied pixel for pixel into the row bounds on the
                    // list box's Graphics.
                    e.Graphics.DrawImage(
                        offscreen,
                        e.Bounds,
                        new Rectangle(
                            Point.Empty,
                            e.Bounds.Size),
                        GraphicsUnit.Pixel);
                }
            }
        }

        /// <summary>
        /// Measures the item.
        /// </summary>
        /// <param name="e">The <see cref="GarbeNix.UI.Events.GenericSizableListBoxMeasureItemEventArgs{ActivityState}" /> instance containing the event data.</param>
        /// <returns></returns>
        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<ActivityState> e)
        {
            // A null argument yields the minimal height of the two borders, 16 pixels.
            if (e == null)
            {
                return BorderPadding * 2;
            }

            ActivityState state = e.Item;

            // Here the starting width is the client width minus IconSize, not the row width minus
            // RightSpacing and 16 as in DrawItem.
            int textWidth = e.ClientRectangle.Width - IconSize;

            // Both fonts are underlined here whatever the selection state, matching the fonts
            // DrawItem uses for a selected row.
            using (Font timeFont = new Font(e.Font, FontStyle.Underline))
            using (Font titleFont = new Font(e.Font, (FontStyle.Bold | FontStyle.Underline)))
            {
                SizeF timeTextSize = e.Graphics.MeasureString(
                    GetTimeText(e.Item),
                    timeFont,
                    textWidth / 2);

                int timeHeight = (int)timeTextSize.Height;

                // One subtraction removes the time block width, the icon column and the padding;
                // DrawItem performs the same reductions in two steps.
                textWidth -= (int)timeTextSize.Width + IconSize + IconPadding + InterTextPadding;

                int height = 0;

                SizeF titleTextSize = e.Graphics.MeasureString(
                    state.Title,
                    titleFont,
                    textWidth);

                height += (int)titleTextSize.Height + InterTextPadding;

                SizeF messageSize = e.Graphics.MeasureString(
                    state.LastStatusMessage,
                    timeFont,
                    textWidth);

                height += (int)messageSize.Height;

                int textHeight = Math.Max(timeHeight, height);

                if (state.ShowsProgress && state.IsRunning)
                {
                    SizeF progressSize = e.Graphics.MeasureString(
                        String.Format(CultureInfo.CurrentCulture, ActivityMessages.Global_ValuePercentage, state.Progress),
                        timeFont,
                        textWidth);

                    // A running activity that shows progress adds one percentage-text height plus
                    // InterTextPadding, matching the progress row DrawItem places below the text.
                    textHeight += (int)progressSize.Height + InterTextPadding;
                }

                // The icon sets a minimum height, then the two borders and the gap between items
                // are added: a text height of 40 gives 40 + 16 + 8 = 64, and a text height of 20
                // gives 24 + 16 + 8 = 48.
                return Math.Max(textHeight, IconSize) + (BorderPadding * 2) + ItemSpacing;
            }
        }

        #endregion Public Methods

        #region Private Static Methods

        /// <summary>
        /// Returns two lines separated by a newline, with the start time converted to local time
        /// and formatted in the current culture.
        /// </summary>
        private static string GetTimeText(ActivityState state)
        {
            // For a running activity the duration is measured against the current UTC clock, so
            // each call can return a different string.
            if (state.IsRunning)
            {
                return
                    String.Format(
                        CultureInfo.CurrentCulture,
                        "Started: {0}\nDuration: {1}",
                        state.StartDateTimeUtc.ToLocalTime().ToString(CultureInfo.CurrentCulture),
                        (DateTime.UtcNow - state.StartDateTimeUtc).FormatTimeSpan());
            }

            // A finished item shows its start time under the "Start" label, with the duration
            // running from start to end.
            return
                String.Format(
                        CultureInfo.CurrentCulture,
                        "Start: {0}\nDuration: {1}",
                        state.StartDateTimeUtc.ToLocalTime().ToString(CultureInfo.CurrentCulture),
                        (state.EndDateTimeUtc - state.StartDateTimeUtc).FormatTimeSpan());
        }

        #endregion Private Static Methods
    }
}
