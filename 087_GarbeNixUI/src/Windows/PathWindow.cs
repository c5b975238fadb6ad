using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Branding;

namespace GarbeNix.UI.Windows
{
    /// <summary>
    /// An alpha blended control.
    /// </summary>
    public abstract class PathWindow : Form
    {
        private readonly Pen _outlinePen = new Pen(ColorTranslator.FromHtml("#4E4EB0"), 5);

        private GraphicsPath _outlinePath;
        private GraphicsPath _path;
        private bool _useOversizeLogo;
        private IContainer components;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the PathWindow class.
        /// </summary>
        protected PathWindow()
        {
            InitializeComponent();
            // Together these flags make OnPaint draw the whole window in one buffered pass,
            // without a separate background erase.
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the outline path of the window.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GraphicsPath OutlinePath
        {
            get { return _outlinePath; }
            set
            {
                _outlinePath = value;
                // This only repaints. Unlike Path, it leaves the window region alone, and null
                // turns off the custom drawing in OnPaint.
                Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the region path of the window.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GraphicsPath Path
        {
            get { return _path; }

            set
            {
                // A null value is ignored, so the previous shape and region stay in place.
                if (value != null)
                {
                    _path = value;
                    // The outline starts as the same path object as the region path. A later
                    // OutlinePath set can replace it without changing the region.
                    _outlinePath = value;

                    using (var clone = (GraphicsPath)_path.Clone())
                    {
                        // Widening by a 1-pixel pen and uniting with the original grows the region
                        // slightly past the path edge, so border pixels stay inside the window.
                        clone.Widen(Pens.Black);

                        Region region = null;
                        try
                        {
                            region = new Region(clone);
                            region.Union(_path);
                        }
                        catch
                        {
                            // The region is disposed only on failure. On success the form's Region
                            // property receives it.
                            if (region != null)
                            {
                                region.Dispose();
                            }
                            throw;
                        }
                        Region = region;
                        Invalidate();
                    }
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the form can accept activation.
        /// </summary>
        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        /// <summary>
        /// Gets the usable client rectangle of the window.
        /// </summary>
        protected abstract Rectangle UsableBounds { get; }

        /// <summary>
        /// Gets or sets a value indicating whether an oversize logo is used.
        /// </summary>
        protected bool UseOversizeLogo
        {
            get { return _useOversizeLogo; }
            set
            {
                // Repaint only on a real change.
                if (_useOversizeLogo != value)
                {
                    _useOversizeLogo = value;
                    Invalidate();
                }
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Raises the Paint event.
        /// </summary>
        /// <param name="e">
        /// A PaintEventArgs that contains the event data.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // Without an outline path nothing custom is drawn and only base painting runs.
            if (_outlinePath != null)
            {
                var graphics = e.Graphics;
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                using (Brush brush = new LinearGradientBrush(ClientRectangle, Color.WhiteSmoke, Color.White, LinearGradientMode.Vertical))
                {
                    graphics.FillPath(brush, _outlinePath);

                    if (_useOversizeLogo)
                    {
                        // For a 300-wide client, offset is 100. The logo is drawn 200 wide from
                        // x=100 and from y=-100 to the client height plus 50, so it spills past
                        // the top and bottom.
                        int offset = ClientRectangle.Width / 3;
                        WorkbenchIcon.Draw(graphics, new SizeF(offset * 2, ClientRectangle.Height + 150),
                            new PointF(offset, -100), 6, null);
                    }
                    else
                    {
                        var bounds = UsableBounds;
                        // The logo is inset 10 px on every side, so 200x100 bounds give a 180x80
                        // logo.
                        WorkbenchIcon.Draw(graphics, new SizeF(bounds.Width - 20, bounds.Height - 20),
                            new PointF(bounds.Left + 10, bounds.Top + 10), 6, null);
                    }

                    // The outline is drawn last so it sits over the fill and the logo.
                    graphics.DrawPath(_outlinePen, _outlinePath);
                }
                // Smoothing is reset before base painting and any Paint handlers run.
                graphics.SmoothingMode = SmoothingMode.None;
            }
            base.OnPaint(e);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the Control and optionally releases 
        /// the managed resources.
        /// </summary>
        /// <param name="disposing">
        /// A value indicating whether to release or not the managed resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            // Components are released only when disposing. The paths and the pen are released on
            // every call.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            if (_path != null)
            {
                _path.Dispose();
            }

            if (_outlinePath != null)
            {
                _outlinePath.Dispose();
            }

            if (_outlinePen != null)
            {
                _outlinePen.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes a ShadowedPathWindow.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            ClientSize = new Size(292, 266);
            FormBorderStyle = FormBorderStyle.None;
            Name = "ShadowedPathWindow";
            ShowInTaskbar = false;
            ResumeLayout(false);
        }
        #endregion
    }
}
