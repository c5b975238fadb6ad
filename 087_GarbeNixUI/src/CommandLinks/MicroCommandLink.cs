/*
 * Draws a compact command link: a rounded, gradient-filled box with a glyph at the top left and
 * word-wrapped text beside it, styled from the transition state kept by CommandLinkBase. OnPaint
 * draws the committed ActiveState at full opacity, then overlays ActiveState plus the animating
 * state at TransitionAlpha, then draws the text. Each box is rendered into an offscreen bitmap and
 * blended onto the control, so the overlay can be partly transparent. Drawing the text also
 * measures the content size, which DoLayout recomputes after Text changes or a layout.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.CommandLinks
{
    using GarbeNix.UI.Helper;

    public class MicroCommandLink : CommandLinkBase
    {
        private const int ButtonBorderWidth = 1;
        private const int CornerSize = 8;
        /// <summary>
        /// Also used as the inner padding on all four sides.
        /// </summary>
        private const int ImageToTextSpacing = 4;

        private bool _alwaysShowFocusRect;

        /// <summary>
        /// 0 marks the measured size as stale. DoLayout then re-measures, and each paint overwrites
        /// both values.
        /// </summary>
        private int _contentHeight;
        private int _contentWidth;

        /// <summary>
        /// Point size before the auto-scale factor is applied.
        /// </summary>
        private float _fontSize = 8f;

        /// <summary>
        /// Null selects the built-in default focus colour.
        /// </summary>
        private Color? _focusRectColor;

        private Image _glyph;
        private bool _iconAlwaysActive;
        /// <summary>
        /// Drawn when Glyph is null, and disposed with the control.
        /// </summary>
        private readonly Image _missingGlyphImage = Properties.Resources._16_x_16_x_16m___arrow_right_n;
        private Padding _innerPadding = new Padding(ImageToTextSpacing);

        public MicroCommandLink()
        {
            this.Width = 100;
        }

        [Category("Appearance")]
        [Description("True to always show the 'focus' rectangle")]
        public bool AlwaysShowFocusRect
        {
            get
            {
                return this._alwaysShowFocusRect;
            }

            set
            {
                this._alwaysShowFocusRect = value;
                this.Invalidate();
            }
        }

        [Category("Appearance")]
        [Description("The colour of the rectangle drawn round the control when it has focus")]
        public Color? FocusRectColor
        {
            get
            {
                return this._focusRectColor;
            }

            set
            {
                this._focusRectColor = value;
                this.Invalidate();
            }
        }

        [Category("Appearance")]
        [Description("The font size")]
        public float FontSize
        {
            get
            {
                return this._fontSize;
            }

            set
            {
                this._fontSize = value;
                this.Invalidate();
            }
        }

        [Category("Glyph")]
        [Description("Image to be displayed on the command link. (none) = default green arrow.")]
        public Image Glyph
        {
            get
            {
                return this._glyph;
            }

            // The previous stored image is disposed, and what ImageHelper.CopyImage returns is
            // stored. The control owns and disposes whatever it stores.
            set
            {
                if (this._glyph != null)
                {
                    this._glyph.Dispose();
                }

                this._glyph = ImageHelper.CopyImage(value);
                this.Invalidate();
            }
        }

        /// <summary>
        /// Reads the committed Focused bit. During a focus wax it reads false until the fade
        /// completes; once a wane starts it reads false at once.
        /// </summary>
        public bool HighlightActive
        {
            get
            {
                return HaveActiveState(this.ActiveState, ActiveStates.Focused);
            }

            set
            {
                if (value)
                {
                    this.SelectHighlight();
                }
                else
                {
                    this.DeselectHighlight();
                }
            }
        }

        [Category("Appearance")]
        [Description("Whether to always draw the icon in active state")]
        public bool IconAlwaysActive
        {
            get
            {
                return _iconAlwaysActive;
            }
            set
            {
                _iconAlwaysActive = value;
                Invalidate();
            }
        }

        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
                // Resets and re-measures the content size, since new text changes it.
                InvalidateSizeCalculation();
            }
        }

        protected override Image ToolTipGlyph
        {
            get
            {
                // Returns null when the default arrow is being shown.
                return this._glyph;
            }
        }

        private Image ActualImage
        {
            get
            {
                return this._glyph ?? this._missingGlyphImage;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Both images are left undisposed in the designer.
            if (disposing && !DesignMode)
            {
                if (this._glyph != null)
                {
                    this._glyph.Dispose();
                }

                if (this._missingGlyphImage != null)
                {
                    this._missingGlyphImage.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        protected override void DoLayout()
        {
            // Measures by drawing the text through a Graphics created on the control, using the
            // fallback glyph's size when Glyph is null.
            if (this._contentHeight == 0)
            {
                using (Graphics g = this.CreateGraphics())
                {
                    this.DrawCommandLinkText(g, this.ActualImage.Size, out this._contentHeight, out this._contentWidth);
                }
            }

            // A zero MinimumSize dimension means no limit. The control is only grown, never
            // shrunk.
            if (this.MinimumSize.Height != 0)
            {
                if (this.Height < this.MinimumSize.Height)
                {
                    this.Height = this.MinimumSize.Height;
                }
            }

            if (this.MinimumSize.Width != 0)
            {
                if (this.Width < this.MinimumSize.Width)
                {
                    this.Width = this.MinimumSize.Width;
                }
            }

            this.Invalidate();
        }

        protected override void InvalidateSizeCalculation()
        {
            // CommandLinkBase.OnLayout calls this and then DoLayout. The second call finds a size
            // already measured and only applies MinimumSize.
            this._contentHeight = 0;
            this._contentWidth = 0;
            this.DoLayout();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            // The base override adds MousePressed again. That call either returns early because
            // the same wax is running, or queues a duplicate that the review removes.
            this.AddTransitionTo(ActiveStates.MousePressed);
            base.OnMouseDown(e);
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            // The base override repeats the Hot transition, which collapses the same way, and also
            // schedules the tooltip.
            this.AddTransitionTo(ActiveStates.Hot);
            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.Hot);
            base.OnMouseLeave(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.MousePressed);
            base.OnMouseUp(e);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            Size glyphSize;
            // The committed look is always drawn fully opaque; its glyph size is used for text
            // placement unless the overlay below replaces it.
            this.DrawActiveState(e.Graphics, this.ActiveState, 255, out glyphSize);

            if (this.TransitionAlpha > 0)
            {
                // When alpha is above 0 but no transition runs (alpha stays 255 after a wax),
                // ActiveState already includes the state, so only the text is drawn.
                if (this.CurrentTransitionState != null)
                {
                    this.DrawActiveState(e.Graphics, this.ActiveState | this.CurrentTransitionState.Value, this.TransitionAlpha, out glyphSize);
                    this.DrawCommandLinkText(e.Graphics, glyphSize, out this._contentHeight, out this._contentWidth);
                }
                else
                {
                    this.DrawCommandLinkText(e.Graphics, glyphSize, out this._contentHeight, out this._contentWidth);
                }
            }
            else
            {
                this.DrawCommandLinkText(e.Graphics, glyphSize, out this._contentHeight, out this._contentWidth);
            }

            base.OnPaint(e);
        }

        /// <summary>
        /// Builds a closed path from four 8×8 corner arcs, from top left clockwise (180°, 270°, 0°,
        /// 90°). The right and bottom arcs are placed at r.Right and r.Bottom, so r is first inset
        /// by the pen width and then by the corner size on the right and bottom.
        /// </summary>
        private static void RenderRoundedRect(Graphics g, Rectangle rect, Pen pen, Brush brush, bool fill, bool border)
        {
            Size roundSize = new Size(CornerSize, CornerSize);
            Padding halfPenPadding = new Padding((int)pen.Width);
            Rectangle r = rect;
            r = r.ApplyPadding(halfPenPadding);
            r = r.ApplyPadding(new Padding(0, 0, roundSize.Width, roundSize.Height));

            Rectangle r1 = new Rectangle(r.Left, r.Top, roundSize.Width, roundSize.Height);

            Rectangle r2 = new Rectangle(r.Right, r.Top, roundSize.Width, roundSize.Height);

            Rectangle r3 = new Rectangle(r.Left, r.Bottom, roundSize.Width, roundSize.Height);

            Rectangle r4 = new Rectangle(r.Right, r.Bottom, roundSize.Width, roundSize.Height);

            using (System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath())
            {
                gp.AddArc(r1, 180, 90);
                gp.AddArc(r2, 270, 90);
                gp.AddArc(r4, 0, 90);
                gp.AddArc(r3, 90, 90);
                gp.CloseFigure();
                // The border is drawn first and the gradient fill second.
                if (border)
                {
                    g.DrawPath(pen, gp);
                }

                if (fill)
                {
                    g.FillPath(brush, gp);
                }
            }
        }

        /// <summary>
        /// Renders the box and glyph for activeStates into a client-sized bitmap, then blends it
        /// onto g at alpha. At alpha 0 nothing is drawn and glyphSize stays empty.
        /// </summary>
        private void DrawActiveState(Graphics g, ActiveStates activeStates, int alpha, out Size glyphSize)
        {
            glyphSize = new Size();
            if (alpha == 0)
            {
                return;
            }

            using (var bitmap = new Bitmap(this.ClientSize.Width, this.ClientSize.Height, g))
            {
                using (Graphics imageGraphics = Graphics.FromImage(bitmap))
                {
                    imageGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                    // Colours derive from Parent, so a parent must be set by paint time.
                    Color borderColor = this.Parent.BackColor;
                    Color fillColor1 = this.Parent.BackColor;
                    Color fillColor2 = this.Parent.BackColor;
                    // Later checks win: pressed overrides hot, which overrides the focus border.
                    if (HaveActiveState(activeStates, ActiveStates.Focused) || this._alwaysShowFocusRect)
                    {
                        borderColor = this._focusRectColor ?? System.Drawing.ColorTranslator.FromHtml("#49DFFF");
                    }

                    if (HaveActiveState(activeStates, ActiveStates.Hot))
                    {
                        borderColor = this.Parent.BackColor.Darken(64);
                        fillColor1 = this.Parent.BackColor;
                        fillColor2 = this.Parent.BackColor.Darken(20);
                    }

                    if ((activeStates & ActiveStates.Pressed) > 0)
                    {
                        borderColor = this.Parent.BackColor.Darken(64);
                        fillColor1 = this.Parent.BackColor.Darken(30);
                        fillColor2 = this.Parent.BackColor;
                    }

                    // When no state changed the border, it is darkened so the outline still shows
                    // against the parent.
                    if (borderColor == this.Parent.BackColor)
                    {
                        borderColor = this.Parent.BackColor.Darken(32);
                    }

                    using (Pen pen = new Pen(borderColor, 1))
                    {
                        using (Brush fillBrush = new System.Drawing.Drawing2D.LinearGradientBrush(this.ClientRectangle, fillColor1, fillColor2, System.Drawing.Drawing2D.LinearGradientMode.Vertical))
                        {
                            RenderRoundedRect(imageGraphics, this.ClientRectangle, pen, fillBrush, true, true);
                        }
                    }

                    Image activeImage = this.ActualImage;
                    // Without focus, and unless IconAlwaysActive is set, a generated disabled
                    // version of the glyph is drawn.
                    if (!HaveActiveState(activeStates, ActiveStates.Focused) && !_iconAlwaysActive)
                    {
                        activeImage = activeImage.GenerateDisabledImage();
                    }

                    imageGraphics.DrawImageUnscaled(activeImage, new Point(this._innerPadding.Left, this._innerPadding.Top));
                    glyphSize = activeImage.Size;
                    // Only the generated copy is disposed; the stored glyph and the fallback glyph
                    // remain owned by the control.
                    if (activeImage != this.ActualImage)
                    {
                        activeImage.Dispose();
                    }

                    ImageHelper.DrawAlphaImage(g, bitmap, alpha);
                }
            }
        }

        private void DrawCommandLinkText(Graphics g, Size imageSize, out int contentHeight, out int contentWidth)
        {
            contentHeight = 0;
            // The text area is the client rectangle less Padding, the 4 px inner padding, and the
            // glyph width plus 4 on the left.
            Rectangle r = this.ClientRectangle.ApplyPadding(this.Padding).ApplyPadding(this._innerPadding).ApplyPadding(new Padding(imageSize.Width + ImageToTextSpacing, 0, 0, 0));
            int maxTextWidth;

            Color textColor = Color.Black;

            // Scales the font size to the control's auto-scale mode.
            float factor = ControlHelper.GetAutoScaleModeFontSizeFactor(this, g);
            using (Font font = new Font("Segoe UI", this._fontSize * factor, FontStyle.Regular, GraphicsUnit.Point))
            {
                // Disabled text is black passed through MergeTo with BackColor and 160.
                Color plainColor = this.Enabled ? textColor : textColor.MergeTo(this.BackColor, 160);
                TextRenderer.DrawText(
                    g,
                    this.Text,
                    font,
                    r,
                    plainColor,
                    TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);

                // Measured without a width limit or WordBreak, so the width is that of a single
                // line.
                Size measuredTextSize = TextRenderer.MeasureText(g, this.Text, font, new Size(0, 0), TextFormatFlags.NoPadding);
                contentHeight += measuredTextSize.Height;
                maxTextWidth = measuredTextSize.Width;
            }

            // Example with text 60×15, glyph 16×16, Padding 0 and inner padding 4: the width is
            // 60+16+0+8 = 84, and the height is max(15,16) = 16 plus 0 plus 8, which gives 24.
            contentWidth = maxTextWidth + imageSize.Width + this.Padding.Horizontal + this._innerPadding.Horizontal;

            if (contentHeight < imageSize.Height)
            {
                contentHeight = imageSize.Height;
            }

            contentHeight += this.Padding.Vertical;
            contentHeight += this._innerPadding.Vertical;
            // Both horizontal paddings are added once more here, so the example width becomes
            // 84+0+8 = 92.
            contentWidth += this.Padding.Horizontal;
            contentWidth = contentWidth + this._innerPadding.Horizontal;
        }
    }
}
