/*
 * Draws a two-part command link and routes clicks by where a press starts and ends. The main area
 * holds a glyph, a large text line and an optional wrapped sub-instruction, and a narrow strip on
 * the right holds a small arrow; a press and release in the main area raise MainClick, and in the
 * strip raise DropDownClick. Glyph setters go through ReviewGlyphs, which builds private normal,
 * hot and disabled images and then calls InvalidateSizeCalculation. That clears the cached content
 * size and calls DoLayout, which measures through DrawCommandLinkText, applies the AutoSize rules
 * and MinimumSize, and recomputes the strip's hit-test rectangle. Mouse handlers add and remove
 * base-class ActiveStates transitions, and OnPaint renders the border and glyph offscreen before
 * drawing the text, blending in any running transition at TransitionAlpha.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;
using IDeviceContext = System.Drawing.IDeviceContext;

namespace GarbeNix.UI.CommandLinks
{
    /// <summary>
    /// Command link split into a main click area and a right-hand drop-down strip
    /// DropDownButtonWidth pixels wide. Which click event fires depends on the area recorded in
    /// _clickSource at mouse-down.
    /// </summary>
    public class DropDownCommandLink : CommandLinkBase
    {
        /// <summary>
        /// Used only when placing the drop-down arrow horizontally in DrawActiveState.
        /// </summary>
        private const int ButtonBorderWidth = 1;
        /// <summary>
        /// Width of the drop-down strip in pixels. It sets the left edge of the hit-test rectangle,
        /// the right inset of the text, the divider position in both rounded shapes, and the arrow
        /// position, and it is added once to contentWidth.
        /// </summary>
        private const int DropDownButtonWidth = 16;
        /// <summary>
        /// Horizontal gap between the glyph and the text. It also shifts the arrow: Width - 16 + 8
        /// - 1 gives an arrow centre 9 pixels in from the right edge.
        /// </summary>
        private const int ImageToTextSpacing = 8;
        /// <summary>
        /// Vertical gap after the main text. It is added to contentHeight even when there is no
        /// sub-instruction, so a successful measurement never yields a height of zero.
        /// </summary>
        private const int TextToInstructionSpacing = 8;

        /// <summary>
        /// Fixed 10-pixel inset used only in the contentWidth and contentHeight arithmetic, where
        /// Horizontal and Vertical are each 20. Drawing uses the InnerPadding property instead,
        /// which drops to zero when the glyph is centred.
        /// </summary>
        private readonly Padding _innerPadding = new Padding(10);
        /// <summary>
        /// Added to the glyph position after any centring. It does not take part in content
        /// measurement.
        /// </summary>
        private Point _imageOffset = new Point(0, 0);
        /// <summary>
        /// User-supplied disabled image. When null, ReviewGlyphs generates one from the normal
        /// internal glyph.
        /// </summary>
        private Image _disabledGlyph;
        /// <summary>
        /// User-supplied normal image. When null, ReviewGlyphs substitutes a resource image
        /// together with its hot counterpart.
        /// </summary>
        private Image _glyph;
        /// <summary>
        /// User-supplied hover image. When null and Glyph is set, Glyph itself becomes the hot
        /// image and a derived image becomes the normal one.
        /// </summary>
        private Image _hotGlyph;
        /// <summary>
        /// Control-owned copy of the image drawn in the normal state. It is replaced only through
        /// _InternalGlyph, which disposes the old copy.
        /// </summary>
        private Image _internalGlyph;
        /// <summary>
        /// Control-owned copy of the hover image, also returned as the tooltip glyph.
        /// </summary>
        private Image _internalHotGlyph;
        /// <summary>
        /// Defaults to the first AutoSizeMode value, GrowAndShrink, so by default the height tracks
        /// the content exactly.
        /// </summary>
        private AutoSizeMode _autoSizeMode;
        /// <summary>
        /// Kept separately from the base AutoSize because the override reads and writes only this
        /// field.
        /// </summary>
        private bool _autoSize = true;
        /// <summary>
        /// When true, text is measured as an unwrapped single line and DoLayout may also change
        /// Width. When false, only Height is adjusted.
        /// </summary>
        private bool _autoWidthAdjust = false;
        /// <summary>
        /// Area where the current press began. OnMouseUp raises an event only when the release
        /// matches this area, then resets it to None.
        /// </summary>
        private ClickSource _clickSource = ClickSource.None;
        /// <summary>
        /// Cached measured height. Zero means "not measured", which makes DoLayout remeasure. Every
        /// paint also overwrites it.
        /// </summary>
        private int _contentHeight;
        /// <summary>
        /// Cached measured width, reset and recomputed together with _contentHeight.
        /// </summary>
        private int _contentWidth;
        /// <summary>
        /// Null falls back to CornflowerBlue in DrawBorder.
        /// </summary>
        private Color? _focusRectColor;
        private bool _forceDesaturatedGlyph;
        private bool _forceFocusRect;
        /// <summary>
        /// Hit-test area of the drop-down strip, computed in DoLayout. While it is still Empty,
        /// Contains is false everywhere and every press counts as a main-area press.
        /// </summary>
        private Rectangle _rightButtonRect = Rectangle.Empty;
        private string _subInstruction;
        /// <summary>
        /// Control-owned copy of the disabled image, replaced only through _InternalDisabledGlyph.
        /// </summary>
        private Image _internalDisabledGlyph;

        /// <summary>
        /// Constructs a new DropDownCommandLink.
        /// </summary>
        public DropDownCommandLink()
        {
            // The internal glyphs must exist before layout, because DoLayout reads
            // _internalGlyph.Size to measure. ReviewGlyphs also triggers the first measurement.
            this.ReviewGlyphs();
            // Only the width is fixed here; the height comes from the autosize logic in DoLayout
            // once measurement succeeds.
            this.Width = 100;
        }

        #region Events

        /// <summary>
        /// Triggered when the dropdown button is clicked.
        /// </summary>
        public event EventHandler<EventArgs> DropDownClick;

        /// <summary>
        /// Triggered when the main button is clicked.
        /// </summary>
        public event EventHandler<EventArgs> MainClick;

        #endregion

        #region Public Properties

        /// <summary>
        /// Overrides AutoSize so the flag feeds this control's own DoLayout rules rather than the
        /// base sizing. The setter forces a remeasure.
        /// </summary>
        [DefaultValue(true)]
        [Category("Layout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        public override bool AutoSize
        {
            get { return this._autoSize; }
            set
            {
                this._autoSize = value;
                this.InvalidateSizeCalculation();
            }
        }

        /// <summary>
        /// Specifies the mode by which the command link automatically resizes itself.
        /// </summary>
        [Category("Layout")]
        [Description("Specifies the mode by which the command link automatically resizes itself.")]
        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Property has the most appropriate name")]
        public AutoSizeMode AutoSizeMode
        {
            get { return this._autoSizeMode; }
            set
            {
                this._autoSizeMode = value;
                this.InvalidateSizeCalculation();
            }
        }

        /// <summary>
        /// Switching this flag changes how text is measured (unwrapped versus wrapped to the
        /// available width), so the setter clears the cached size.
        /// </summary>
        [Category("Layout")]
        [Description("Whether the control will automatically adjust it's width")]
        public bool AutoWidthAdjust
        {
            get { return this._autoWidthAdjust; }
            set
            {
                this._autoWidthAdjust = value;
                this.InvalidateSizeCalculation();
            }
        }

        /// <summary>
        /// Setting this rebuilds all internal glyphs, because the generated disabled image depends
        /// on whether a custom one exists.
        /// </summary>
        [Category("Glyph")]
        [Description("Image displayed when disabled. (none) = normal glyph grayscaled and opacity reduced to 50%.")]
        public Image DisabledGlyph
        {
            get { return this._disabledGlyph; }
            set
            {
                this._disabledGlyph = value;
                // ReviewGlyphs also remeasures, since glyph size shifts the text and enters the
                // content size.
                this.ReviewGlyphs();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Color of the focus rect.
        /// </summary>
        [Category("Appearance")]
        [Description("The colour of the rectangle drawn round the control when it has focus")]
        public Color? FocusRectColor
        {
            get { return this._focusRectColor; }
            set
            {
                this._focusRectColor = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Whether to always display the focus rect.
        /// </summary>
        [Description("Whether to always display the focus rect.")]
        public bool FocusRectForced
        {
            get { return this._forceFocusRect; }
            set
            {
                this._forceFocusRect = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// When true, ReviewGlyphs derives the normal image from the current normal glyph even when
        /// a hot glyph or the fallback pair is in use.
        /// </summary>
        [Category("Glyph")]
        [SuppressMessage("Microsoft.Naming",
            "CA1704:IdentifiersShouldBeSpelledCorrectly",
            MessageId = "Desaturated",
            Justification = "Spelling is correct.")]
        [Description("Whether to force desaturation of the glyph even if a hot glyph is set.")]
        public bool ForceDesaturatedGlyph
        {
            get { return this._forceDesaturatedGlyph; }
            set
            {
                this._forceDesaturatedGlyph = value;
                this.ReviewGlyphs();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Null selects the resource fallback pair for the normal and hot images.
        /// </summary>
        [Category("Glyph")]
        [Description("Image to be displayed on the command link. (none) = default green arrow.")]
        public Image Glyph
        {
            get { return this._glyph; }
            set
            {
                this._glyph = value;
                this.ReviewGlyphs();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Changing the offset only repaints, because the offset is not part of the measured
        /// content size.
        /// </summary>
        [DefaultValue(typeof(Point), "{X=0,Y=0}")]
        [Category("Glyph")]
        [Description("Adjusts the position of the glyph, relative to where it would naturally sit.")]
        public Point GlyphOffset
        {
            get { return this._imageOffset; }
            set
            {
                this._imageOffset = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Null makes ReviewGlyphs treat Glyph as the hot image and generate the normal image from
        /// it, unless Glyph is also null.
        /// </summary>
        [Category("Glyph")]
        [Description("Image displayed on mouse over. (none) = normal glyph with normal glyph itself rendering with reduced saturation.")]
        public Image HotGlyph
        {
            get { return this._hotGlyph; }
            set
            {
                this._hotGlyph = value;
                this.ReviewGlyphs();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Smaller-formatted text which will appear under the <paramref name="Text"/> property and will wrap.
        /// </summary>
        [Category("Appearance")]
        [Description("Smaller-formatted text which will appear under the Text property and will wrap.")]
        public string SubInstruction
        {
            // Null or empty means only the main text and the fixed spacing are measured. Together
            // with an empty Text, it also centres the glyph.
            get { return this._subInstruction; }
            set
            {
                this._subInstruction = value;
                this.InvalidateSizeCalculation();
            }
        }

        /// <summary>
        /// Gets or sets the text associated with this control.
        /// </summary>
        /// <returns>The text associated with this control.</returns>
        public override string Text
        {
            // Changing the text remeasures, because its wrapped height drives the control's height
            // and decides whether the glyph is centred.
            get { return base.Text; }
            set
            {
                base.Text = value;
                this.InvalidateSizeCalculation();
            }
        }

        /// <summary>
        /// The image to render oinside the tooltip. Specifying a value of null will hide the image.
        /// </summary>
        protected override Image ToolTipGlyph
        {
            // Returns the control-owned hot copy, so the tooltip shows the same image as the hover
            // state.
            get { return this._InternalHotGlyph; }
        }

        #endregion

        #region Private Properties

        /// <summary>
        /// Each setter disposes the previous copy and stores a clone of the new value, so the
        /// control owns its image independently of the image passed in. Setting null just releases
        /// the copy. The argument is evaluated before the setter runs, so expressions that read the
        /// old image (as in ReviewGlyphs) still see it undisposed.
        /// </summary>
        private Image _InternalDisabledGlyph
        {
            get { return this._internalDisabledGlyph; }
            set
            {
                if (this._internalDisabledGlyph != null)
                {
                    this._internalDisabledGlyph.Dispose();
                }
                this._internalDisabledGlyph = value == null ? null : value.Clone() as Image;
            }
        }

        /// <summary>
        /// Same clone-and-dispose pattern for the normal-state image.
        /// </summary>
        private Image _InternalGlyph
        {
            get { return this._internalGlyph; }
            set
            {
                if (this._internalGlyph != null)
                {
                    this._internalGlyph.Dispose();
                }
                this._internalGlyph = value == null ? null : value.Clone() as Image;
            }
        }

        /// <summary>
        /// Same clone-and-dispose pattern for the hover image.
        /// </summary>
        private Image _InternalHotGlyph
        {
            get { return this._internalHotGlyph; }
            set
            {
                if (this._internalHotGlyph != null)
                {
                    this._internalHotGlyph.Dispose();
                }
                this._internalHotGlyph = value == null ? null : value.Clone() as Image;
            }
        }

        /// <summary>
        /// A 10-pixel inset normally, or zero when the glyph is centred, so the centred glyph uses
        /// the whole padded client area.
        /// </summary>
        private Padding InnerPadding
        {
            get
            {
                return this.ShouldCentreImage ? new Padding(0) : new Padding(10);
            }
        }

        /// <summary>
        /// True for a glyph-only button, meaning both Text and SubInstruction are null or empty.
        /// </summary>
        private bool ShouldCentreImage
        {
            get
            {
                return string.IsNullOrEmpty(this.Text) && string.IsNullOrEmpty(this._subInstruction);
            }
        }

        #endregion

        #region Protected Overrides

        /// <summary>
        /// Releases the unmanaged resources used by the System.Windows.Forms.Control and its child controls and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            // The user-supplied images are disposed only outside design mode, but the references
            // are cleared in both cases. The internal copies are released through their setters,
            // which dispose the previous value.
            if (disposing)
            {
                if (!this.DesignMode)
                {
                    if (this._glyph != null)
                    {
                        this._glyph.Dispose();
                    }
                    if (this._hotGlyph != null)
                    {
                        this._hotGlyph.Dispose();
                    }
                    if (this._disabledGlyph != null)
                    {
                        this._disabledGlyph.Dispose();
                    }
                }
                this._glyph = null;
                this._hotGlyph = null;
                this._disabledGlyph = null;
                if (!this.DesignMode)
                {
                    this._InternalGlyph = null;
                    this._InternalHotGlyph = null;
                    this._InternalDisabledGlyph = null;
                }
            }
            base.Dispose(disposing);
        }

        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions in low resource situations.")]
        protected override void DoLayout()
        {
            // Measures only when the cache is cleared. Measuring reuses the paint routine at full
            // alpha on a Graphics created for the control, and the Invalidate at the end repaints
            // over whatever it drew.
            if (this._contentHeight == 0)
            {
                // Failures here (for example no window handle yet, or no internal glyph) are
                // swallowed and leave the height at zero.
                try
                {
                    // Measure height required to draw text and image.
                    using (var graphics = this.CreateGraphics())
                    {
                        this.DrawCommandLinkText(graphics, this.ActiveState, 255, this._internalGlyph.Size, out this._contentHeight, out this._contentWidth);
                    }
                }
                catch
                {
                }

                // Without a measurement, layout stops early: the size, the strip rectangle and the
                // repaint are all left as they were.
                if (this._contentHeight == 0)
                {
                    return;
                }
            }

            if (this._autoSize)
            {
                switch (this._autoSizeMode)
                {
                    // Height is set exactly to the content height, and width only when
                    // AutoWidthAdjust is on. For example, measured 192x49 on a 300x80 control with
                    // AutoWidthAdjust becomes 192x49.
                    case AutoSizeMode.GrowAndShrink:
                        this.Height = this._contentHeight;
                        if (this._autoWidthAdjust)
                        {
                            this.Width = this._contentWidth;
                        }
                        break;
                    // Sizes only ever grow. The same 192x49 content leaves a 300x80 control
                    // unchanged, but raises a 150x30 control to 192x49 when AutoWidthAdjust is on.
                    case AutoSizeMode.GrowOnly:
                        if (this.Height < this._contentHeight)
                        {
                            this.Height = this._contentHeight;
                        }
                        if (this._autoWidthAdjust && this.Width < this._contentWidth)
                        {
                            this.Width = this._contentWidth;
                        }
                        break;
                }
            }

            // MinimumSize is applied after autosizing, so it overrides a shrink. A zero component
            // means no minimum in that dimension.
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

            // The strip starts DropDownButtonWidth pixels in from the right edge and spans the
            // full height. With a client width of 100, any point with X of 84 or more counts as
            // the strip.
            this._rightButtonRect = new Rectangle(
                this.ClientRectangle.Right - DropDownButtonWidth,
                this.ClientRectangle.Top,
                this.ClientRectangle.Width,
                this.ClientRectangle.Height);

            this.Invalidate();
        }

        /// <summary>
        /// Zeroing both cached values is what makes DoLayout remeasure. Size-affecting setters and
        /// ReviewGlyphs all go through here.
        /// </summary>
        protected override void InvalidateSizeCalculation()
        {
            this._contentHeight = 0;
            this._contentWidth = 0;
            this.DoLayout();
        }

        /// <summary>
        /// The current cursor position decides the area. The press is recorded so the release can
        /// be matched against it.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            Point mousePos = this.PointToClient(Cursor.Position);
            if (this._rightButtonRect.Contains(mousePos))
            {
                this.AddTransitionTo(ActiveStates.ButtonPressed);
                this._clickSource = ClickSource.DropDown;
            }
            else
            {
                this.AddTransitionTo(ActiveStates.MousePressed);
                this._clickSource = ClickSource.Left;
            }
        }

        /// <summary>
        /// On entry, exactly one hover state is added, chosen by whether the cursor is over the
        /// strip.
        /// </summary>
        protected override void OnMouseEnter(EventArgs e)
        {
            Point mousePos = this.PointToClient(Cursor.Position);
            this.AddTransitionTo(this._rightButtonRect.Contains(mousePos) ? ActiveStates.ButtonHot : ActiveStates.Hot);
            base.OnMouseEnter(e);
        }

        /// <summary>
        /// Both hover states are removed, because either one may be active when the mouse leaves.
        /// </summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.Hot);
            this.RemoveTransitionFrom(ActiveStates.ButtonHot);
            base.OnMouseLeave(e);
        }

        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "MouseEventArgs is never null according to R#")]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (this._rightButtonRect.Contains(e.Location))
            {
                this.AddTransitionTo(ActiveStates.ButtonHot);
                this.RemoveTransitionFrom(ActiveStates.Hot);
            }
            else
            {
                this.AddTransitionTo(ActiveStates.Hot);
                this.RemoveTransitionFrom(ActiveStates.ButtonHot);
            }
        }

        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "MouseEventArgs is never null according to R#")]
        protected override void OnMouseUp(MouseEventArgs e)
        {
            this.RemoveTransitionFrom(ActiveStates.ButtonPressed);
            this.RemoveTransitionFrom(ActiveStates.MousePressed);

            if (this._rightButtonRect.Contains(e.Location) && this._clickSource == ClickSource.DropDown)
            {
                this.DropDownClick.Raise(this);
            }
            else if (
                this.ClientRectangle.Contains(e.Location) && this._clickSource == ClickSource.Left)
            {
                this.MainClick.Raise(this);
            }
            this._clickSource = ClickSource.None;
        }

        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#")]
        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions in low resource situations.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // Draws the base state at full alpha, then overlays the combined base and transition
            // state at TransitionAlpha. The text is drawn once, with the state that matches the
            // top layer. Painting also refreshes the cached content size, and any drawing failure
            // is swallowed.
            try
            {
                // We draw our own border.
                Size glyphSize;

                // glyphSize from this call places the text when no transition is running;
                // otherwise the overlay call's value is used.
                this.DrawActiveState(e.Graphics, this.ActiveState, 255, out glyphSize);
                if (this.TransitionAlpha > 0 && this.CurrentTransitionState != null)
                {
                    this.DrawActiveState(
                        e.Graphics,
                        this.ActiveState | this.CurrentTransitionState.Value,
                        this.TransitionAlpha,
                        out glyphSize);

                    this.DrawCommandLinkText(
                        e.Graphics,
                        this.ActiveState | this.CurrentTransitionState.Value,
                        this.TransitionAlpha,
                        glyphSize,
                        out this._contentHeight,
                        out this._contentWidth);
                }
                else
                {
                    this.DrawCommandLinkText(
                        e.Graphics, this.ActiveState, 255, glyphSize, out this._contentHeight, out this._contentWidth);
                }
            }
            catch
            {
            }
        }

        #endregion

        #region Irregular shape magic for the fancy pants

        /// <summary>
        /// Outlines the whole client rectangle through the shared rounded-rectangle helper. The
        /// only caller passes a null brush.
        /// </summary>
        private static void RenderFocusRect(
            Graphics g,
            Rectangle rect,
            Pen pen,
            Brush brush)
        {
            GraphicsHelper.RenderRoundedRect(g, rect, pen, brush, false, true);
        }

        /// <summary>
        /// Creates a rectangle with rounded left edges.
        /// </summary>
        private static void RenderLeftRoundedRect(
            Graphics g,
            Rectangle rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border)
        {
            // Corner square side is 20 for heights of 32 or more, otherwise 10, capped at half the
            // width and never below 1. Example: a 100x40 rect gives 20, and a 10x20 rect gives
            // min(10, 5) = 5.
            var radius = rect.Height >= 32 ? 20 : 10;
            radius = Math.Min(radius, rect.Width / 2);
            if (radius <= 0)
            {
                radius = 1;
            }

            // The pen width is inset so the stroke stays inside rect. A null pen means no inset.
            Padding borderWidth = pen != null ? new Padding((int)pen.Width) : new Padding(0);

            // Shrink rect by the width of the pen and the roundedness of the border.
            var rRect = rect;
            // For a 100x40 rect at the origin with a 1-pixel pen, this gives (1,1,98,38), and the
            // next line gives (1,1,78,18), leaving room for r-sized corner squares at the right
            // and bottom.
            rRect = rRect.ApplyPadding(borderWidth);
            rRect = rRect.ApplyPadding(new Padding(0, 0, radius, radius));

            // The rectangles of the corners.
            var topLeftCorner = new Rectangle(rRect.Left, rRect.Top, radius, radius);
            // Despite its name, this square sits at rRect.Left and rRect.Bottom and holds the
            // bottom-left arc.
            var bottomRightCorner = new Rectangle(rRect.Left, rRect.Bottom, radius, radius);

            // Create the path.
            using (var path = new GraphicsPath())
            {
                path.AddArc(topLeftCorner, 180, 90);
                // Vertical divider at rRect.Right + radius - 16, which is 83 in the 100x40
                // example. GraphicsPath joins it to the arcs with straight segments, giving a
                // shape whose right edge is the divider.
                path.AddLine(rRect.Right + radius - DropDownButtonWidth, rRect.Top, rRect.Right + radius - DropDownButtonWidth, rRect.Bottom + radius);
                path.AddArc(bottomRightCorner, 90, 90);
                path.CloseFigure();

                // Prepare clipping area.
                g.SetClip(rect);

                // Outer border.
                if (border && pen != null)
                {
                    g.DrawPath(pen, path);
                }

                // Finally, fill the rectangle.
                if (fill)
                {
                    g.FillPath(brush, path);
                }

                // Reset clip region.
            }
            // The clip set above is cleared, so later drawing on the same Graphics is not confined
            // to rect.
            g.ResetClip();
        }

        /// <summary>
        /// Creates a rectangle with rounded right edges.
        /// </summary>
        private static void RenderRightRoundedRect(
            Graphics g,
            Rectangle rect,
            Pen pen,
            Brush brush,
            bool fill,
            bool border)
        {
            // Same radius rule as the left shape, so the two shapes meet at the same divider.
            var radius = rect.Height >= 32 ? 20 : 10;
            radius = Math.Min(radius, rect.Width / 2);
            if (radius <= 0)
            {
                radius = 1;
            }

            Padding borderWidth = pen != null ? new Padding((int)pen.Width) : new Padding(0);

            // Shrink rect by the width of the pen and the roundedness of the border.
            var rRect = rect;
            // Same insets as the left shape. The corner squares start at rRect.Right and reach the
            // right edge (99 in the 100x40 example).
            rRect = rRect.ApplyPadding(borderWidth);
            rRect = rRect.ApplyPadding(new Padding(0, 0, radius, radius));

            // The rectangles of the corners.
            var topRightCorner = new Rectangle(rRect.Right, rRect.Top, radius, radius);
            var bottomRightCorner = new Rectangle(rRect.Right, rRect.Bottom, radius, radius);

            // Create the path.
            using (var path = new GraphicsPath())
            {
                // Top-right arc (270 to 360 degrees), then bottom-right arc (0 to 90), then the
                // divider line back up at the same X as the left shape's right edge, closing the
                // strip.
                path.AddArc(topRightCorner, 270, 90);
                path.AddArc(bottomRightCorner, 360, 90);
                path.AddLine(rRect.Right + radius - DropDownButtonWidth, rRect.Bottom + radius, rRect.Right + radius - DropDownButtonWidth, rRect.Top);
                path.CloseFigure();

                // Prepare clipping area.
                g.SetClip(rect);

                // Outer border.
                if (border && pen != null)
                {
                    g.DrawPath(pen, path);
                }

                // Finally, fill the rectangle.
                if (fill)
                {
                    g.FillPath(brush, path);
                }

                // Reset clip region.
            }
            // Clip reset after the strip is drawn.
            g.ResetClip();
        }

        #endregion

        #region Private Helpers

        /// <summary>
        /// With alpha 0 nothing is drawn and glyphSize stays empty, so the text would start with no
        /// glyph inset.
        /// </summary>
        private void DrawActiveState(Graphics g, ActiveStates activeStates, int alpha, out Size glyphSize)
        {
            glyphSize = new Size();

            // Everything is first drawn on a bitmap the size of the client area, then blended onto
            // g at the requested alpha, so a transition overlay fades as one layer.
            if (alpha == 0)
            {
                return;
            }

            // Create an offscreen graphics to render it all convincingly onto at the appropriate alpha level.

            using (Bitmap offscreenImage = new Bitmap(
                this.ClientSize.Width,
                this.ClientSize.Height,
                g))
            using (Graphics offscreenGraphics = Graphics.FromImage(offscreenImage))
            {
                offscreenGraphics.SmoothingMode = SmoothingMode.HighQuality;

                // The border is drawn before the arrow and glyph, so they sit on top of the
                // gradients.
                this.DrawBorder(activeStates, offscreenGraphics);

                // And the image itself.
                var imageRect = this.ClientRectangle;
                imageRect = imageRect.ApplyPadding(this.Padding);

                // Padding, then the 10-pixel inset (or zero when centring), define where the glyph
                // starts.
                imageRect = imageRect.ApplyPadding(this.InnerPadding);

                Image image;
                // Disabled wins over hover. Hover or a main-area press selects the hot image.
                // Strip hover and strip presses keep the normal image.
                if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Disabled))
                {
                    image = this._InternalDisabledGlyph;
                }
                else if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Hot)
                    || (activeStates & (ActiveStates.MousePressed | ActiveStates.MousePressedOutside)) > 0)
                {
                    image = this._InternalHotGlyph;
                }
                else
                {
                    image = this._internalGlyph;
                }

                int stateOffsetX = imageRect.Left + this._imageOffset.X;
                int stateOffsetY = imageRect.Top + this._imageOffset.Y;
                if (this.ShouldCentreImage)
                {
                    // Centring example: a 100x60 client with zero padding and a 16x16 glyph moves
                    // it by (100-16)/2 = 42 and (60-16)/2 = 22, plus GlyphOffset.
                    stateOffsetX += (imageRect.Width - image.Width) / 2;
                    stateOffsetY += (imageRect.Height - image.Height) / 2;
                }

                // Draw the dropdown arrow.
                int dropDownGfxCenterX = this.ClientRectangle.Width - DropDownButtonWidth + ImageToTextSpacing - ButtonBorderWidth;
                // The triangle is 6 pixels wide and 4 tall, pointing down. For height 40, it spans
                // Y 18 to 22, centred vertically.
                int dropDownGfxCenterY = (this.ClientRectangle.Height - 4) / 2;
                offscreenGraphics.FillPolygon(
                    Brushes.DimGray,
                    new[]
                        {
                            new Point(dropDownGfxCenterX - 3, dropDownGfxCenterY),
                            new Point(dropDownGfxCenterX + 3, dropDownGfxCenterY),
                            new Point(dropDownGfxCenterX, dropDownGfxCenterY + 4)
                        });

                // Draw the glyph.
                offscreenGraphics.DrawImage(image, stateOffsetX, stateOffsetY, image.Size.Width, image.Size.Height);

                // Merge the state to the final image
                ImageHelper.DrawAlphaImage(g, offscreenImage, alpha);
                // The reported size lets DrawCommandLinkText move the text right of the glyph.
                glyphSize = image.Size;
            }
        }

        /// <summary>
        /// Colour choices are layered in a fixed order (focus, hover, strip hover, press, strip
        /// press, forced focus), and later layers overwrite earlier ones. Hover and press colours
        /// read Parent.BackColor, so those states, and the default borders, need a parent.
        /// </summary>
        private void DrawBorder(ActiveStates activeStates, Graphics offscreenGraphics)
        {
            // Start transparent then paint different colors.
            var focusRectBrushColor = Color.Transparent;
            // leftBorderColor and the top/bottom brush colours style the main shape.
            var leftBorderColor = Color.Transparent;
            // rightBorderColor and the leftSide/rightSide bottom colours style the strip. Despite
            // their names, the latter two are the top and bottom stops of the strip's vertical
            // gradient.
            var rightBorderColor = Color.Transparent;
            var topBrushColor = Color.Transparent;
            var bottomBrushColor = Color.Transparent;
            var leftSideBottomBrushColor = Color.Transparent;
            var rightSideBottomBrushColor = Color.Transparent;

            var paintFocusRect = false;

            if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Focused))
            {
                // Set up for non-hot-state focus.
                paintFocusRect = true;
                // Focus alone requests the focus rectangle; a later hover or press state cancels
                // it.
                focusRectBrushColor = this._focusRectColor ?? Color.CornflowerBlue;
            }
            if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Hot))
            {
                // Set up for hot state.
                paintFocusRect = false;
                leftBorderColor =
                    this.Parent.BackColor.Darken(64);
                topBrushColor = this.Parent.BackColor;
                bottomBrushColor = Color.FromArgb(200, this.Parent.BackColor.Darken(20));
            }
            if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.ButtonHot))
            {
                paintFocusRect = false;
                rightBorderColor =
                    this.Parent.BackColor.Darken(64);
                leftSideBottomBrushColor = this.Parent.BackColor;
                rightSideBottomBrushColor = Color.FromArgb(200, this.Parent.BackColor.Darken(20));
            }
            if ((activeStates & (ActiveStates.MousePressed | ActiveStates.MousePressedOutside)) > 0)
            {
                // Set up for hot state.
                paintFocusRect = false;
                leftBorderColor =
                    this.Parent.BackColor.Darken(64);
                topBrushColor = this.Parent.BackColor.Darken(30);
                bottomBrushColor = Color.FromArgb(200, this.Parent.BackColor);
            }
            if ((activeStates & (ActiveStates.ButtonPressed | ActiveStates.ButtonPressedOutside)) > 0)
            {
                paintFocusRect = false;
                rightBorderColor =
                    this.Parent.BackColor.Darken(64);
                leftSideBottomBrushColor = this.Parent.BackColor.Darken(30);
                rightSideBottomBrushColor = Color.FromArgb(200, this.Parent.BackColor);
            }
            if (this._forceFocusRect)
            {
                // Set up for forced focus rect paint.
                paintFocusRect = true;
                focusRectBrushColor = this._focusRectColor ?? Color.CornflowerBlue;
            }

            // Default borders are filled in only when no focus rectangle is drawn. Focused and
            // idle keeps transparent borders, so the focus outline shows alone. Unfocused and idle
            // gets darkened borders around transparent gradients.
            if (!paintFocusRect)
            {
                if (leftBorderColor == Color.Transparent)
                {
                    leftBorderColor = this.Parent.BackColor.Darken(DropDownButtonWidth);
                }
                if (rightBorderColor == Color.Transparent)
                {
                    rightBorderColor = this.Parent.BackColor.Darken(DropDownButtonWidth);
                }
            }

            // One pen and one gradient per shape, spanning the full client height.
            using (var leftBorder = new Pen(leftBorderColor, 1))
            using (var rightBorder = new Pen(rightBorderColor, 1))
            using (var topBrush = new LinearGradientBrush(
                this.ClientRectangle,
                topBrushColor,
                bottomBrushColor,
                LinearGradientMode.Vertical))
            using (var bottomBrush = new LinearGradientBrush(
                this.ClientRectangle,
                leftSideBottomBrushColor,
                rightSideBottomBrushColor,
                LinearGradientMode.Vertical))
            {
                // Draw actual border.
                RenderLeftRoundedRect(offscreenGraphics, this.ClientRectangle, leftBorder, topBrush, true, true);
                RenderRightRoundedRect(offscreenGraphics, this.ClientRectangle, rightBorder, bottomBrush, true, true);
            }

            // The focus outline is drawn last so it lies over both shapes.
            if (paintFocusRect)
            {
                using (var focusRectPen = new Pen(focusRectBrushColor))
                {
                    // Draw focus rect.
                    RenderFocusRect(offscreenGraphics, this.ClientRectangle, focusRectPen, null);
                }
            }
        }

        /// <summary>
        /// Serves both painting and measuring: it draws the text into g and reports the size the
        /// content needs. DoLayout calls it on a temporary Graphics to fill the cache, and OnPaint
        /// calls it to draw and refresh the cache.
        /// </summary>
        private void DrawCommandLinkText(
            Graphics g,
            ActiveStates activeStates,
            int alpha,
            Size imageSize,
            out int contentHeight,
            out int contentWidth)
        {
            contentHeight = 0;
            int textWidth;
            int instructionWidth = 0;
            // Create space for the image.
            var textRect = this.ClientRectangle;
            textRect = textRect.ApplyPadding(this.Padding);

            textRect = textRect.ApplyPadding(this.InnerPadding);
            // The text is inset left by the glyph width plus 8 and right by the strip width.
            // Example: width 200, zero Padding, 10 inner inset and a 16-pixel glyph gives a text
            // area from X 34, 140 pixels wide.
            textRect = textRect.ApplyPadding(new Padding(imageSize.Width + ImageToTextSpacing, 0, DropDownButtonWidth, 0));

            Color textColor = ColorTranslator.FromHtml("#4C4C4C");

            // The base colour is merged toward GrayText when disabled, or toward a highlight
            // colour when hovered or pressed in the main area, with alpha passed as the merge
            // amount.
            if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Disabled))
            {
                textColor = textColor.MergeTo(Color.FromKnownColor(KnownColor.GrayText), alpha);
            }
            else if (CommandLinkBase.HaveActiveState(activeStates, ActiveStates.Hot)
                || (activeStates & (ActiveStates.MousePressed | ActiveStates.MousePressedOutside)) > 0)
            {
                textColor = textColor.MergeTo(ColorTranslator.FromHtml("#0032C2"), alpha);
            }

            // The font sizes follow the control's auto-scale factor, so measurement and drawing
            // scale together.
            var scalingFactor = this.GetAutoScaleModeFontSizeFactor(g);

            using (var font = new Font("Segoe UI", 12 * scalingFactor, FontStyle.Regular, GraphicsUnit.Point))
            {
                // Finally draw the text.
                TextRenderer.DrawText(
                    g,
                    this.Text,
                    font,
                    textRect,
                    textColor,
                    TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                Size textSize;
                // With AutoWidthAdjust, the text is measured as one unwrapped line, so its width
                // can drive Width. Otherwise it is wrapped to the text area's width, so only the
                // height grows.
                if (this._autoWidthAdjust)
                {
                    textSize = TextRenderer.MeasureText(
                        g,
                        this.Text,
                        font,
                        new Size(0, 0),
                        TextFormatFlags.NoPadding);
                    contentHeight += textSize.Height;
                    textWidth = textSize.Width;
                }
                else
                {
                    textSize = TextRenderer.MeasureText(
                        g,
                        this.Text,
                        font,
                        new Size(textRect.Width, 0),
                        TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                    contentHeight += textSize.Height;
                    textWidth = textSize.Width;
                }
                // The sub-instruction starts below the measured main text, plus the spacing added
                // next.
                textRect = textRect.ApplyPadding(new Padding(0, textSize.Height, 0, 0));
            }

            // Add a gap.
            textRect = textRect.ApplyPadding(new Padding(0, TextToInstructionSpacing, 0, 0));
            contentHeight += TextToInstructionSpacing;

            // Add the instruction.

            if (!string.IsNullOrEmpty(this._subInstruction))
            {
                using (var font = new Font("Segoe UI", 9 * scalingFactor, FontStyle.Regular, GraphicsUnit.Point))
                {
                    TextRenderer.DrawText(
                        g,
                        this._subInstruction,
                        font,
                        textRect,
                        textColor,
                        TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                    Size instructionSize;
                    // Same measuring rule as the main text: unwrapped width with AutoWidthAdjust,
                    // otherwise wrapped to the remaining text width.
                    if (this.AutoWidthAdjust)
                    {
                        instructionSize = TextRenderer.MeasureText(
                            g,
                            this._subInstruction,
                            font,
                            new Size(0, 0),
                            TextFormatFlags.NoPadding);
                        contentHeight += instructionSize.Height;
                        instructionWidth = instructionSize.Width;
                    }
                    else
                    {
                        instructionSize = TextRenderer.MeasureText(
                            g,
                            this._subInstruction,
                            font,
                            new Size(textRect.Width, 0),
                            TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis | TextFormatFlags.NoPadding);
                        contentHeight += instructionSize.Height;
                        instructionWidth = instructionSize.Width;
                    }
                }
            }

            // The wider of the two text blocks, plus the glyph width, Padding.Horizontal and 20.
            // Example: text 120 wide, no sub-instruction, 16-pixel glyph, zero Padding gives 156.
            contentWidth = textWidth > instructionWidth ? textWidth : instructionWidth;
            contentWidth += imageSize.Width;
            contentWidth += this.Padding.Horizontal;
            contentWidth += this._innerPadding.Horizontal;

            // The height is at least the glyph height, so a short text line never clips the glyph.
            if (contentHeight < imageSize.Height)
            {
                contentHeight = imageSize.Height;
            }

            if (contentWidth < imageSize.Width)
            {
                contentWidth = imageSize.Width;
            }

            // Continuing the example: text height 21 + 8 spacing = 29, plus 20 gives 49. The width
            // 156 gains another 20 and the 16-pixel strip, giving 192.
            contentHeight += this.Padding.Vertical;
            contentHeight += this._innerPadding.Vertical;
            contentWidth += this.Padding.Horizontal;
            contentWidth += this._innerPadding.Horizontal;
            contentWidth += DropDownButtonWidth;
        }

        /// <summary>
        /// Builds the three internal images from the user-supplied ones, with fallbacks. No Glyph:
        /// fallback normal, HotGlyph or fallback hot. Glyph without HotGlyph: Glyph becomes hot and
        /// a derived image becomes normal. Both set: used as given. ForceDesaturatedGlyph derives
        /// the normal image in the other cases. Any failure is swallowed, leaving whatever was
        /// assigned so far.
        /// </summary>
        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions in low resource situations.")]
        private void ReviewGlyphs()
        {
            try
            {
                var useInternalFallbackImage = false;

                // Review normal glyph.
                if (this._glyph == null)
                {
                    // The setter stores a clone, so the shared resource image is never disposed by
                    // this control.
                    this._InternalGlyph = Properties.ImageResources._16_x_16_x_16m___arrow_right_n;
                    useInternalFallbackImage = true;
                }
                else
                {
                    this._InternalGlyph = this._glyph;
                }

                // Review hot glyph.
                this._InternalHotGlyph = this._hotGlyph ?? Properties.ImageResources._16_x_16_x_16m___arrow_right_h;

                if (!useInternalFallbackImage && this._hotGlyph == null)
                {
                    // The hot copy must be taken before the normal image is replaced. The argument
                    // on the next line reads the old normal image before the setter disposes it.
                    this._InternalHotGlyph = this._InternalGlyph;
                    this._InternalGlyph = ImageHelper.GenerateNormalFromHot(this._InternalGlyph);
                }
                else if (this._forceDesaturatedGlyph)
                {
                    this._InternalGlyph = ImageHelper.GenerateNormalFromHot(this._InternalGlyph);
                }

                // Review the disabled state glyph or create/alter one!
                this._InternalDisabledGlyph = this._disabledGlyph ??
                    ImageHelper.GenerateDisabledImage(this._InternalGlyph);

                // Glyph size feeds the text offset and the content size, so the control is
                // remeasured after any glyph change.
                this.InvalidateSizeCalculation();
            }
            catch
            {
            }
        }

        #endregion

        /// <summary>
        /// Where the current press began. None between gestures means a release without a matching
        /// press raises nothing.
        /// </summary>
        private enum ClickSource
        {
            None,
            Left,
            DropDown
        }
    }
}
