namespace GarbeNix.UI.Wizard
{
    using System;
    using System.Globalization;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// A tab on a <see cref="ChunkyTabControl"/>.
    /// </summary>
    [Localizable(false)]
    public sealed class ChunkyTab
    {
        private string _caption;
        private bool _enabled;
        /// <summary>
        /// Highlight opacity from 0 to 255; Review decays it while the tab is neither selected,
        /// pressed nor hovered.
        /// </summary>
        private int _opacity;
        private string _subCaption;
        /// <summary>
        /// Visible defaults to true, but Enabled is only set to true in the constructors.
        /// </summary>
        private bool _visible = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="ChunkyTab"/> class.
        /// </summary>
        /// <param name="caption">The caption.</param>
        /// <param name="subCaption">The sub caption.</param>
        public ChunkyTab(string caption, string subCaption)
        {
            _caption = caption;
            _subCaption = subCaption;
            _enabled = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ChunkyTab"/> class.
        /// </summary>
        /// <param name="parent">The parent tab.</param>
        /// <param name="caption">The caption.</param>
        /// <param name="subCaption">The sub caption.</param>
        public ChunkyTab(ChunkyTabControl parent, string caption, string subCaption)
        {
            if (parent == null)
            {
                // Checked before assigning so that a tab is never left half attached; this
                // constructor registers the tab with the control through AddTab.
                throw new ArgumentNullException("parent");    
            }

            // Parent must be assigned before AddTab, because later members such as Selected and
            // Invalidate call CheckParent.
            Parent = parent;
            _caption = caption;
            _subCaption = subCaption;
            _enabled = true;

            Parent.AddTab(this);
        }

        #region Properties

        /// <summary>
        /// Gets whether the tab is faded or not.
        /// </summary>
        /// <value>The state of the navigation.</value>
        public bool Animating { get; private set; }

        /// <summary>
        /// Gets or sets the caption.
        /// </summary>
        /// <value>The caption.</value>
        [Localizable(true)]
        public string Caption
        {
            get
            {
                return _caption;
            }

            set
            {
                _caption = value;
                // Invalidate needs a parent when the tab is visible, so setting Caption on a
                // visible tab without a parent throws InvalidOperationException.
                Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="ChunkyTab"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        public bool Enabled
        {
            get
            {
                return _enabled;
            }

            set
            {
                _enabled = value;

                // Guarded so that Enabled can be set on a tab not yet attached to a control
                // without throwing.
                if (Parent != null)
                {
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets the height needed to render the required contents.
        /// </summary>
        /// <value>The height needed to render the required contents.</value>
        public int IdealHeight { get; private set; }

        /// <summary>
        /// Gets or sets the parent tab.
        /// </summary>
        /// <value>The parent tab.</value>
        public ChunkyTabControl Parent { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="ChunkyTab"/> is the selected on the parent control.
        /// </summary>
        /// <value><c>true</c> if selected; otherwise, <c>false</c>.</value>
        public bool Selected
        {
            get
            {
                CheckParent();
                return Parent.SelectedTab == this;
            }

            set
            {
                CheckParent();

                // Selecting is delegated to the parent, which holds the single selected tab, so
                // selecting one tab implicitly deselects any other.
                if (value)
                {
                    Parent.SelectedTab = this;
                    return;
                }

                // Deselecting a tab that is not the current selection is a no-op, so it cannot
                // clear another tab's selection.
                if (!Selected)
                {
                    return;
                }

                Parent.SelectedTab = null;
            }
        }

        /// <summary>
        /// Gets or sets the sub caption.
        /// </summary>
        /// <value>The sub caption.</value>
        [Localizable(true)]
        public string SubCaption
        {
            get
            {
                return _subCaption;
            }

            set
            {
                _subCaption = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="ChunkyTab"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        public bool Visible
        {
            get
            {
                return _visible;
            }

            set
            {
                _visible = value;

                if (Parent != null)
                {
                    // Visibility changes the layout of all tabs, so the whole control is
                    // invalidated rather than just this tab; Invalidate would be skipped once
                    // _visible is false.
                    Parent.Invalidate();
                }
            }
        }
        #endregion

        /// <summary>
        /// Invalidates only this tab.
        /// </summary>
        public void Invalidate()
        {
            // A hidden tab occupies no area, so there is nothing to repaint and no parent is
            // required.
            if (!_visible)
            {
                return;
            }

            CheckParent();
            Parent.InvalidateTab();
        }

        /// <summary>
        /// Paints the specified graphics.
        /// </summary>
        /// <param name="graphics">The graphics.</param>
        /// <param name="clipArea">The clip area.</param>
        /// <param name="index">The index.</param>
        /// <param name="selected">if set to <c>true</c> [selected].</param>
        /// <param name="hover">if set to <c>true</c> [hover].</param>
        /// <param name="down">if set to <c>true</c> [down].</param>
        /// <param name="renderNumber">if set to <c>true</c> [render number].</param>
        /// <param name="font">The font.</param>
        /// <param name="colorScheme">The color scheme.</param> 
        /// <param name="padding">The padding to use.</param>
        public void Paint(
            Graphics graphics, 
            Rectangle clipArea, 
            int index, 
            bool selected, 
            bool hover, 
            bool down, 
            bool renderNumber, 
            Font font,
            ChunkTabsColorScheme colorScheme,
            int padding)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (font == null)
            {
                throw new ArgumentNullException("font");
            }

            if (colorScheme == null)
            {
                throw new ArgumentNullException("colorScheme");
            }

            Color numberColour = colorScheme.Number;
            Color captionColour = colorScheme.Title;
            Color descColour = colorScheme.Description;

            // A disabled tab draws all text in the DisabledText colour and drops its highlight at
            // once without animating.
            if (!Enabled)
            {
                numberColour = colorScheme.DisabledText;
                captionColour = colorScheme.DisabledText;
                descColour = colorScheme.DisabledText;

                _opacity = 0;
            }
            else
            {
                // The !Enabled term can never be true inside this branch; selection or a pressed
                // mouse keeps the highlight fully opaque and stops the fade.
                if (selected | down || !Enabled)
                {
                    _opacity = 255;
                    Animating = false;
                }
                else if (hover)
                {
                    _opacity = 255;
                    Animating = false;
                }
                else
                {
                    // Only an idle, enabled tab fades out, and Review decrements _opacity only
                    // while Animating is true.
                    Animating = true;
                }
            }

            // The number is drawn first because its measured width shifts the caption rectangle to
            // the right.
            Size numberSize = RenderNumbers(graphics, clipArea, index, renderNumber, font, padding, numberColour);

            // render main captions etc.
            Rectangle captionRect = new Rectangle(
                clipArea.X + numberSize.Width, 
                clipArea.Y + (Selected ? padding / 2 : 0),
                clipArea.Width - padding - numberSize.Width,
                clipArea.Height - (padding / 2));

            Size captionSize;

            // Caption uses a fixed 10-point size of the given family, matching the size
            // CalculateSize measures with, so the layout and the drawing agree.
            using (Font splitFont = new Font(font.FontFamily, 10))
            {
                // The selected tab top-aligns its caption to leave room for the sub caption below,
                // while others centre the caption vertically.
                if (Selected)
                {
                    TextRenderer.DrawText(graphics, Caption, splitFont, captionRect, captionColour, TextFormatFlags.Right | TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis);
                }
                else
                {
                    TextRenderer.DrawText(graphics, Caption, splitFont, captionRect, captionColour, TextFormatFlags.Right | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis);
                }

                // The measured caption height is where RenderSelected starts the sub caption.
                captionSize = TextRenderer.MeasureText(graphics, Caption, splitFont, new Size(captionRect.Width, captionRect.Height), TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis);
            }

            if (Selected)
            {
                RenderSelected(graphics, font, padding, descColour, captionRect, captionSize, TextFormatFlags.Right);
            }
        }

        /// <summary>
        /// Calculates the size of the tab.
        /// </summary>
        /// <param name="graphics">The graphics device context.</param>
        /// <param name="index">The index.</param>
        /// <param name="renderNumber">if set to <c>true</c> [render number].</param>
        /// <param name="font">The font.</param>
        /// <param name="width">The width.</param>
        /// <param name="padding">The padding to use.</param>
        [SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "padding*2", Justification = "Overflow hugely unlikely here.")]
        internal void CalculateSize(IDeviceContext graphics, int index, bool renderNumber, Font font, int width, int padding)
        {
            // The height is the largest of the candidate heights below, computed through Enlarge.
            int requiredHeight = 0;

            // calculate how much space the number should use up
            Size numberSize = new Size(0, 0);

            if (renderNumber)
            {
                // Must match RenderNumbers: the same 17-point font and the same current-culture
                // string, or the measured height differs from the drawn one.
                using (Font numberFont = new Font(font.FontFamily, 17))
                {
                    string number = index.ToString(CultureInfo.CurrentCulture);
                    // 9999 acts as an effectively unbounded height, so only the width limits
                    // wrapping.
                    numberSize = TextRenderer.MeasureText(graphics, number, numberFont, new Size(width, 9999), TextFormatFlags.Default);
                }

                requiredHeight = Enlarge(requiredHeight, numberSize.Height + padding);
            }

            // calculate how much the caption would occupy, not including the subcaption
            Size captionSize;

            using (Font captionFont = new Font(font.FontFamily, 10))
            {
                // Width left after the number column and padding; if it is zero or negative, the
                // measured text wraps badly.
                captionSize = TextRenderer.MeasureText(graphics, Caption, captionFont, new Size(width - (numberSize.Width + padding), 9999), TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis);
            }

            // Only the selected tab reserves room for its sub caption, so selecting a different
            // tab changes the tab heights.
            if (Selected)
            {
                // calculate how much the subcaption would occupy, not including the caption
                Size subCaptionSize = TextRenderer.MeasureText(graphics, SubCaption, font, new Size(width - (numberSize.Width + padding), 9999), TextFormatFlags.Right | TextFormatFlags.WordBreak);

                // factor in the caption+subcaption, and 2x their padding
                requiredHeight = Enlarge(requiredHeight, captionSize.Height + subCaptionSize.Height + (padding * 2));
            }
            else
            {
                // factor in the caption + its padding
                requiredHeight = Enlarge(requiredHeight, captionSize.Height + (padding * 2));
            }

            // Stored for the parent control to lay out the tabs; it is not refreshed until the
            // next call.
            IdealHeight = requiredHeight;      
        }

        /// <summary>
        /// Reviews the drawn state of the control.
        /// </summary>
        /// <param name="animate">if set to <c>true</c> animate by ticking away a partial amount of opacity instead of all of it.</param>
        internal void Review(bool animate)
        {
            // The value is captured before the early return so that a repaint is only requested
            // when the opacity actually changes.
            int beforeOpacity = _opacity;
            if (!Animating)
            {
                return;
            }

            if (!animate)
            {
                // Dropping 512, more than the full 255 range, clears the highlight in a single
                // step.
                _opacity = _opacity - 512;
            }
            else
            {
                // At 40 per tick, a fade from 255 takes 7 ticks: 255, 215 and so on down to 15,
                // then it clamps to 0.
                _opacity = _opacity - 40;
            }

            // The value is clamped so that opacity never goes negative; once at 0, later ticks
            // change nothing and cause no repaint.
            if (_opacity < 0)
            {
                _opacity = 0;
            }

            if (beforeOpacity != _opacity)
            {
                Invalidate();
            }
        }

        /// <summary>
        /// Prefer the second item provided they are not the same.
        /// </summary>
        /// <param name="current">The current.</param>
        /// <param name="effect">The effect.</param>
        /// <returns>The item with the precedence.</returns>
        private static int Enlarge(int current, int effect)
        {
            // Returns the larger value, and with ties returns current; this makes a running
            // maximum.
            if (effect <= current)
            {
                return current;
            }

            return effect;
        }

        /// <summary>
        /// Renders the numbers.
        /// </summary>
        /// <param name="graphics">The graphics.</param>
        /// <param name="clipArea">The clip area.</param>
        /// <param name="index">The index.</param>
        /// <param name="renderNumber">if set to <c>true</c> [render number].</param>
        /// <param name="font">The font.</param>
        /// <param name="padding">The padding.</param>
        /// <param name="numberColour">Color of the number.</param>
        /// <returns>The size used by the number.</returns>
        private static Size RenderNumbers(Graphics graphics, Rectangle clipArea, int index, bool renderNumber, Font font, int padding, Color numberColour)
        {
            // calculate how much space the number should use up
            Size numberSize = new Size(0, 0);

            // render number
            if (renderNumber)
            {
                // The rectangle is offset by half the padding but keeps the full clip size, so the
                // number can overflow into the caption area unless the caption rectangle is
                // shifted.
                Rectangle numberRect = new Rectangle(clipArea.X + (padding / 2), clipArea.Y + (padding / 2), clipArea.Width, clipArea.Height);

                using (Font numberFont = new Font(font.FontFamily, 17))
                {
                    string number = index.ToString(CultureInfo.CurrentCulture);
                    TextRenderer.DrawText(graphics, number, numberFont, numberRect, numberColour, TextFormatFlags.Default);
                    // Measured with the zero-size proposed bounds, so the size is that of a single
                    // unwrapped line.
                    numberSize = TextRenderer.MeasureText(graphics, number, numberFont, numberSize, TextFormatFlags.Default);
                }
            }

            return numberSize;
        }

        /// <summary>
        /// Checks the parent exists.
        /// </summary>
        private void CheckParent()
        {
            if (Parent == null)
            {
                throw new InvalidOperationException("Tab must be joined to a control. Set the \"Parent\" property.");
            }
        }

        /// <summary>
        /// Renders the selected.
        /// </summary>
        /// <param name="graphics">The graphics.</param>
        /// <param name="font">The font.</param>
        /// <param name="padding">The padding.</param>
        /// <param name="descColour">Color of the desc.</param>
        /// <param name="captionRect">The caption rect.</param>
        /// <param name="captionSize">Size of the caption.</param>
        /// <param name="formatFlags">The format flags.</param>
        private void RenderSelected(
            Graphics graphics, Font font, int padding, Color descColour, Rectangle captionRect, Size captionSize, TextFormatFlags formatFlags)
        {
            // The sub caption starts below the measured caption; its height loses another half
            // padding and can be zero or negative for tall captions.
            Rectangle subCaptionRect = new Rectangle(
                captionRect.X,
                captionRect.Y + captionSize.Height,
                captionRect.Width,
                captionRect.Height - captionSize.Height - (padding / 2));

            // check the subcaption would fit into its "box". If not, don't draw it.
            Size subCaptionSize = TextRenderer.MeasureText(
                graphics,
                SubCaption,
                font,
                new Size(subCaptionRect.Width, subCaptionRect.Height),
                formatFlags | TextFormatFlags.WordEllipsis | TextFormatFlags.WordBreak);

            // Strict comparisons mean text that exactly fills the box is also skipped, so a
            // partial sub caption is never drawn.
            if (subCaptionSize.Width < subCaptionRect.Width && subCaptionSize.Height < subCaptionRect.Height)
            {
                TextRenderer.DrawText(
                    graphics,
                    SubCaption,
                    font,
                    subCaptionRect,
                    descColour,
                    formatFlags | TextFormatFlags.WordEllipsis | TextFormatFlags.WordBreak);
            }
        }
    }
}
