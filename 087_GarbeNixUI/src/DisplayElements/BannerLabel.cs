#define CODE_ANALYSIS

namespace GarbeNix.UI.DisplayElements
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Drawing.Text;
	using System.Windows.Forms;
	using Properties;

	/// <summary>   A banner label. </summary>
	public sealed class BannerLabel : Control
	{
		private Image _Image;

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the GarbeNix.UI.DisplayElements.BannerLabel class.
        /// </summary>
        public BannerLabel()
        {
            // The banner is decorative, so it never takes keyboard focus.
            TabStop = false;
            Font = new Font("Segoe UI", 12);
            Text = Strings.BannerLabel_DefaultText;

			// Transparent BackColor is only allowed once SupportsTransparentBackColor is set, so
			// this must come before line 408.
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			// Double buffering stops flicker when the gradient is redrawn on resize.
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);

			this.BackColor = Color.Transparent;
        }
		#endregion Constructors

        #region Methods

        #region Overrides
        /// <summary>
        /// Raises the <see cref="Control.FontChanged" /> event. 
        /// </summary>
        /// <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
        protected override void OnFontChanged(EventArgs e)
        {
            // Text is measured nowhere, so a new font only needs a repaint.
            base.Invalidate();

            base.OnFontChanged(e);
        }
        /// <summary>
        /// Raises the <see cref="Control.Paint" /> event.
        /// </summary>
        /// <param name="e">A <see cref="PaintEventArgs" /> that contains the event data.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            GraphicsPath path;
            int iIconWidth;
            Rectangle rectText;

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;

            using (var brush = new LinearGradientBrush(this.ClientRectangle, Color.RoyalBlue, Color.White, LinearGradientMode.Horizontal))
            {
                // 11 pixels are taken off each side so the corner arcs, each 10 wide and placed at
                // Right and Bottom, stay inside the client area. For example, a 200x40 client
                // gives a 189x29 rect, and its right arcs end at 199.
                var rect = new Rectangle(this.ClientRectangle.Location, new Size(this.ClientRectangle.Width - 11, this.ClientRectangle.Height - 11));

                var rectCornerTL = new Rectangle(rect.Left,  rect.Top,  10, 10);
                var rectCornerTR = new Rectangle(rect.Right, rect.Top,  10, 10);
                var rectCornerBL = new Rectangle(rect.Left,  rect.Bottom, 10, 10);
                var rectCornerBR = new Rectangle(rect.Right, rect.Bottom, 10, 10);

                using (path = new GraphicsPath())
                {
                    // The arcs run clockwise from top-left; CloseFigure joins them with straight
                    // edges into a rounded rectangle.
                    path.AddArc(rectCornerTL, 180, 90);
                    path.AddArc(rectCornerTR, 270, 90);
                    path.AddArc(rectCornerBR, 360, 90);
                    path.AddArc(rectCornerBL, 90, 90);
                    path.CloseFigure();

                    e.Graphics.FillPath(brush, path);
                }

                // With no image the text starts 5 pixels from the left edge.
                iIconWidth = 0;

                if (this.Image != null)
                {
                    iIconWidth = this.Image.Width;
                    // The image is drawn at its own size, 5 pixels from the left and centered
                    // vertically, and is never scaled to fit.
                    e.Graphics.DrawImage(this.Image, new Rectangle(this.ClientRectangle.Left + 5, this.ClientRectangle.Top + (this.ClientRectangle.Height - this.Image.Height) / 2, this.Image.Width, this.Image.Height), new Rectangle(0, 0, this.Image.Width, this.Image.Height), GraphicsUnit.Pixel);
                }

                // Text starts after the icon and a 5-pixel inset; the width leaves 10 pixels of
                // margin in all.
                rectText = new Rectangle(this.ClientRectangle.Left + iIconWidth + 5, this.ClientRectangle.Top, this.ClientRectangle.Width - (10 + iIconWidth), this.ClientRectangle.Height);

                TextRenderer.DrawText(e.Graphics, this.Text, this.Font, rectText, Color.White, Color.Transparent, TextFormatFlags.SingleLine | TextFormatFlags.VerticalCenter);
            }
        }
        /// <summary>
        /// Raises the <see cref="Control.Resize" /> event.
        /// </summary>
        /// <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
        protected override void OnResize(EventArgs e)
        {
            // The gradient brush spans the whole client rectangle, so any resize needs a full
            // repaint.
            base.Invalidate();

            base.OnResize(e);
        }
        /// <summary>
        /// Raises the <see cref="Control.TextChanged" /> event. 
        /// </summary>
        /// <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
        protected override void OnTextChanged(EventArgs e)
        {
            base.Invalidate();

            base.OnTextChanged(e);
        }
        #endregion //Overrides

        #endregion Methods

        #region Properties

        #region Public Properties

        /// <summary>
        /// Gets/sets the Image displayed within the BannerLabel.
        /// </summary>
        /// <value>   The image. </value>
        public Image Image
        {
            get
            {
                return _Image;
            }
            // Setting the image does not invalidate, so a change shows only on the next repaint.
            set
            {
                _Image = value;
            }
        }
        #endregion //Public Properties

        #endregion Properties
    }
}
