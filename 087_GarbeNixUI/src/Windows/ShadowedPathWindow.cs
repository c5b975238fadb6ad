using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;
using NotebookDesigners;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Windows
{
    /// <summary>
    /// A custom shaped alpha blended window that is shadowed.
    /// </summary>
    /// <seealso cref="PathWindow"/>
    public abstract class ShadowedPathWindow : PathWindow
    {
        /// <summary>
        /// Kept so that a shadow created later starts in the same state.
        /// </summary>
        private bool _invisible;
        /// <summary>
        /// The shadow is a separate top-level window. It is created on first show and never in
        /// design mode.
        /// </summary>
        private Projection _shadow;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ShadowedPathWindow class.
        /// </summary>
        protected ShadowedPathWindow()
        {

        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the parameters required to create the handle for the control.  See helpful 
        /// notes in MSDN.
        /// </summary>
        protected sealed override CreateParams CreateParams
        {
            get
            {
                var parameters = base.CreateParams;
                // The window does not take focus when clicked and stays off the taskbar and the
                // Alt+Tab list.
                parameters.ExStyle = parameters.ExStyle | 0x08000080;// WS_EX_NOACTIVATE, WS_EX_TOOLWINDOW
                return parameters;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the form can accept activation.
        /// </summary>
        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Raise the Closed event.
        /// </summary>
        /// <param name="e">
        /// An EventArgs that contains the event data.
        /// </param>
        protected override void OnClosed(EventArgs e)
        {
            // The shadow is hidden before it is disposed so it does not stay on screen after the
            // owner closes.
            HideShadow();
            _shadow.Dispose();
            base.OnClosed(e);
        }

        /// <summary>
        /// Raise the Load event.
        /// </summary>
        /// <param name="e">
        /// An EventArgs that contains the event data.
        /// </param>
        protected override void OnLoad(EventArgs e)
        {
            if (!DesignMode)
            {
                // ShowShadow runs first because it creates the shadow whose handle the next call
                // uses.
                ShowShadow();
                // The shadow is made topmost first, then the window itself, so the window ends up
                // above its shadow. Left, Top and the zero size are ignored because of SWP_NOMOVE
                // and SWP_NOSIZE.
                NativeMethods.SetWindowPos(_shadow.Handle,
                    // Place the window above all non-topmost windows
                    NativeMethods.HWND_TOPMOST,
                    // Window left position
                    Left,
                    // Window top position
                    Top,
                    // Window width
                    0,
                    // Window height
                    0,
                    // Keep the current position and size, do not activate
                    NativeMethods.SWP_NOACTIVATE | NativeMethods.SWP_NOMOVE | NativeMethods.SWP_NOSIZE);

                NativeMethods.SetWindowPos(Handle,
                    // Place the window above all non-topmost windows
                    NativeMethods.HWND_TOPMOST,
                    // Window left position
                    Left,
                    // Window top position
                    Top,
                    // Window width
                    0,
                    // Window height
                    0,
                    // Keep the current position and size, do not activate
                    NativeMethods.SWP_NOACTIVATE | NativeMethods.SWP_NOMOVE | NativeMethods.SWP_NOSIZE);
            }
            base.OnLoad(e);
        }

        /// <summary>
        /// Raise the Move event.
        /// </summary>
        /// <param name="e">
        /// An EventArgs that contains the event data.
        /// </param>
        protected override void OnMove(EventArgs e)
        {
            // The shadow follows every move, keeping its 5 px offset.
            SetShadowDimensions();
            base.OnMove(e);
        }

        /// <summary>
        /// Raise the VisibleChanged event.
        /// </summary>
        /// <param name="e">
        /// An EventArgs that contains the event data.
        /// </param>
        protected override void OnVisibleChanged(EventArgs e)
        {
            // The shadow's visibility tracks this window's.
            if (Visible)
            {
                ShowShadow();
            }
            else
            {
                HideShadow();
            }
            base.OnVisibleChanged(e);
        }

        /// <summary>
        /// Sets a value indicating whether the window is invisible.
        /// </summary>
        /// <param name="invisible">
        /// A value indicating whether the window is invisible.
        /// </param>
        protected void SetInvisible(bool invisible)
        {
            _invisible = invisible;
            // Opacity 0 keeps the window shown but fully transparent. The shadow is told
            // separately because it paints through a layered bitmap and its PaintInternal skips
            // drawing while invisible.
            Opacity = invisible ? 0 : 1;

            if (_shadow != null)
            {
                _shadow.SetInvisible(invisible);
            }
        }

        /// <summary>
        /// Hide the shadow of the window.
        /// </summary>
        private void HideShadow()
        {
            if (_shadow != null)
            {
                _shadow.Hide();
            }
        }

        /// <summary>
        /// Sets the dimension of the shadow of the window.
        /// </summary>
        private void SetShadowDimensions()
        {
            if (_shadow != null)
            {
                // The 5 px offset matches the -5 path shift in PaintInternal. A window at
                // (100,200) puts its shadow at (105,205), the same size.
                _shadow.Location = new Point(Location.X + 5, Location.Y + 5);
                _shadow.Size = Size;
                Invalidate();
            }
        }

        /// <summary>
        /// Shows the shadow of the window.
        /// </summary>
        private void ShowShadow()
        {
            // No extra top-level window is created inside the designer.
            if (!DesignMode)
            {
                if (_shadow == null)
                {
                    // Created once and reused across show and hide. Only OnClosed disposes it.
                    _shadow = new Projection(this, _invisible);
                }
                SetShadowDimensions();
                _shadow.Show();
            }
        }

        #endregion

        /// <summary>
        /// A control representing the shadow of the parent window. 
        /// </summary>
        private class Projection : PathWindow
        {
            private bool _invisible;
            /// <summary>
            /// Supplies the shape to shadow. Cleared on dispose so any later paint draws nothing.
            /// </summary>
            private ShadowedPathWindow _owner;

            #region Constructors

            /// <summary>
            /// Initializes a new instance of the Projection class.
            /// </summary>
            /// <param name="owner">
            /// Owner of this window.
            /// </param>
            /// <param name="invisible">
            /// A value indicating whether the window is invisible.
            /// </param>
            public Projection(ShadowedPathWindow owner, bool invisible)
            {
                _owner = owner;
                _invisible = invisible;

                // Manual placement lets the Location set by the owner take effect instead of the
                // default placement by Windows.
                StartPosition = FormStartPosition.Manual;
                Size = owner.Size;

                // Painted at once from the owner's current Path. Reading Handle in SetBitmap
                // creates the window handle here.
                PaintInternal();
            }

            #endregion

            #region Properties

            /// <summary>
            /// Gets the parameters required to create the handle for the control.  See helpful 
            /// notes in MSDN.
            /// </summary>
            protected sealed override CreateParams CreateParams
            {
                get
                {
                    var parameters = base.CreateParams;
                    // WS_EX_LAYERED makes the content come only from UpdateLayeredWindow with
                    // per-pixel alpha, not from normal painting.
                    parameters.ExStyle = parameters.ExStyle | 0x08080080;// WS_EX_LAYERED, WS_EX_NOACTIVATE, WS_EX_TOOLWINDOW
                    return parameters;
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
            /// Gets the usable bounds of the window.
            /// </summary>
            protected override Rectangle UsableBounds
            {
                get { return ClientRectangle; }
            }

            #endregion

            #region Methods

            /// <summary>
            /// Sets a value indicating whether the window is invisible.
            /// </summary>
            /// <param name="invisible">
            /// A value indicating whether the window is invisible.
            /// </param>
            public void SetInvisible(bool invisible)
            {
                // Repaint only when the flag really changes.
                if (_invisible != invisible)
                {
                    _invisible = invisible;
                    PaintInternal();
                }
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
                _owner = null;
                base.Dispose(disposing);
            }

            /// <summary>
            /// Raise the Paint event.
            /// </summary>
            /// <param name="e">
            /// A PaintEventArgs that contains the event data.
            /// </param>
            protected sealed override void OnPaint(PaintEventArgs e)
            {
                // Base painting and Paint handlers are skipped. The content is always the layered
                // bitmap.
                PaintInternal();
            }

            /// <summary>
            /// Paint the projected shadow.
            /// </summary>
            private void PaintInternal()
            {
                // Nothing is drawn while invisible, after dispose, or before the owner has a Path.
                if (!_invisible && _owner != null && _owner.Path != null)
                {
                    // A new Bitmap of this size is 32bpp ARGB, as SetBitmap requires, and starts
                    // fully transparent.
                    using (var bitmap = new Bitmap(Width, Height))
                    {
                        using (var graphics = Graphics.FromImage(bitmap))

                        // The clone is transformed in place below, so the owner's path stays
                        // unchanged.
                        using (var path = (GraphicsPath)_owner.Path.Clone())
                        {
                            #region Exclude upper shadow section

                            // Offset the path to match the window offset
                            using (var projectionTransform = new Matrix(1, 0, 0, 1, -5, -5))
                            {
                                // Transform the path
                                path.Transform(projectionTransform);
                            }
                            // Create the region
                            using (var region = new Region(path))
                            {
                                // Exclude the window region from the shadow
                                graphics.ExcludeClip(region);
                            }

                            #endregion

                            #region Fill shadow
                            // Each pass fills at alpha 0x1A (26 of 255). Where all five overlap,
                            // alpha builds to about 1-(229/255)^5, roughly 106, so the shadow is
                            // darkest near the owner and fades outward.
                            using (var brush = new SolidBrush(Color.FromArgb(0x1A, Color.Black)))
                            {
                                // The path starts at -5,-5, which is the owner's position in
                                // shadow coordinates. Five 1 px shifts bring it to 0,0, giving a
                                // soft edge below and right, while the clip hides the part under
                                // the owner.
                                for (var i = 0; i < 5; i++)
                                {
                                    // Shift the path one pixel further
                                    using (var growTransform = new Matrix(1, 0, 0, 1, 1, 1))
                                    {
                                        // The shifts add up because the same path is transformed
                                        // each pass.
                                        path.Transform(growTransform);
                                    }

                                    // Fill the path
                                    graphics.FillPath(brush, path);
                                }
                            }
                            #endregion
                        }

                        // Draw the bitmap
                        SetBitmap(bitmap, 255);
                    }
                }
            }

            [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.ReleaseDC(System.IntPtr,System.IntPtr)", Justification = "There is nothing different the function can do if the ReleaseDC call fails.")]
            [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.UpdateLayeredWindow(System.IntPtr,System.IntPtr,GarbeNix.UI.Helper.NativeMethods+Point@,GarbeNix.UI.Helper.NativeMethods+W32Size@,System.IntPtr,GarbeNix.UI.Helper.NativeMethods+Point@,System.Int32,GarbeNix.UI.Helper.NativeMethods+BLENDFUNCTION@,System.Int32)", Justification = "There is nothing different the function can do if the UpdateLayeredWindow call fails.")]
            private void SetBitmap(Bitmap bitmap, byte opacity)
            {
                // Per-pixel blending through UpdateLayeredWindow needs a 32bpp bitmap with an
                // alpha channel.
                if (bitmap.PixelFormat != PixelFormat.Format32bppArgb)
                {
                    throw new InvalidOperationException("The bitmap must be 32ppp with alpha-channel.");
                }

                // The screen DC is the destination context. The memory DC holds the bitmap as the
                // source.
                var screenDc = NativeMethods.GetDC(IntPtr.Zero);
                var memDc = NativeMethods.CreateCompatibleDC(screenDc);
                var hBitmap = IntPtr.Zero;
                var oldBitmap = IntPtr.Zero;

                try
                {
                    // GetHbitmap creates a GDI bitmap that must be freed with DeleteObject.
                    hBitmap = bitmap.GetHbitmap(Color.FromArgb(0));
                    oldBitmap = NativeMethods.SelectObject(memDc, hBitmap);

                    var size = new NativeMethods.W32Size(bitmap.Width, bitmap.Height);
                    var pointSource = new NativeMethods.Point(0, 0);
                    // Passing the current Left and Top keeps the window where it is while its
                    // content is replaced.
                    var topPos = new NativeMethods.Point(Left, Top);

                    var blend = new NativeMethods.BLENDFUNCTION
                    {
                        BlendOp = NativeMethods.AC_SRC_OVER,
                        BlendFlags = 0,
                        SourceConstantAlpha = opacity,
                        AlphaFormat = NativeMethods.AC_SRC_ALPHA
                    };

                    // With ULW_ALPHA and AC_SRC_ALPHA each pixel uses its own alpha, scaled by
                    // SourceConstantAlpha. A value of 255 adds no extra fade.
                    NativeMethods.UpdateLayeredWindow(Handle, screenDc, ref topPos, ref size, memDc, ref pointSource, 0, ref blend,
                        NativeMethods.ULW_ALPHA);
                }
                finally
                {
                    // The old bitmap is selected back before the HBITMAP is deleted, and the
                    // memory DC is deleted last.
                    NativeMethods.ReleaseDC(IntPtr.Zero, screenDc);
                    // If GetHbitmap threw, nothing was selected, so only the DCs are cleaned up.
                    if (hBitmap != IntPtr.Zero)
                    {
                        NativeMethods.SelectObject(memDc, oldBitmap);
                        NativeMethods.DeleteObject(hBitmap);
                    }
                    NativeMethods.DeleteDC(memDc);
                }
            }
            #endregion
        }
    }
}
