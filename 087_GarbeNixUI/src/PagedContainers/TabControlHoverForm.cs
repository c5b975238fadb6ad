/*
 * Shows a borderless preview window that cross-fades between images. It is horizontally centered
 * on a given screen point, with its top at that point's Y. On its first call, Change sizes and
 * places the form at once. On later calls it records the old and target size and position and
 * starts a timer-driven animation. FadeTimerTick then walks a shared step index through the
 * _factors easing table. Each tick blends the next image over the current one, resizes the form
 * and slides it sideways, or ramps Opacity in or out. FadeIn and FadeOut use the same timer and
 * step counter, each start overwrites _animationState so only one mode runs, and the last fade-out
 * step closes the form.
 */
#region

using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Theming;

#endregion

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    ///     Provides a borderless <see cref="Form" /> used by <see cref="TabControl{T}" /> to display a hover preview form.
    /// </summary>
    public sealed class TabControlHoverForm : Form
    {
        /// <summary>
        /// Total padding added to each image dimension. OnPaint draws the image at (5, 5), leaving
        /// a 5 px frame on every side, so a 200x100 image gives a 210x110 form.
        /// </summary>
        private const int BorderWidth = 10;

        /// <summary>
        /// Easing curve indexed by _fadeStep from 0 to 8. It rises slowly, passes 0.5 at step 4 and
        /// ends at 1, and the values at i and 8 - i add up to 1. It serves as the next image's
        /// blend weight, the fraction for size and X interpolation, and the opacity during fades.
        /// </summary>
        private readonly float[] _factors = { 0f, 0.04839f, 0.1129f, 0.24194f, 0.5f, 0.75806f, 0.8871f, 0.95161f, 1f };

        /// <summary>
        /// Selects which mode FadeTimerTick advances; with None the next tick simply disables the
        /// timer.
        /// </summary>
        private AnimationState _animationState;
        private Image _currentImage;
        /// <summary>
        /// Step index into _factors shared by every mode; FinishAnimation and FinishFadeIn reset it
        /// to 0, while the fade-out path closes the form instead.
        /// </summary>
        private int _fadeStep;
        /// <summary>
        /// Location captured when a size/position animation starts; each intermediate frame
        /// interpolates X from here and keeps this Y.
        /// </summary>
        private Point _lastPosition;
        private Image _nextImage;
        private Point _newPosition;
        /// <summary>
        /// A width of 0 marks "no resize needed"; FadeTimerTick checks this before touching Size.
        /// </summary>
        private Size _newSize;
        private Size _oldSize;
        /// <summary>
        /// False until the first Change has laid the form out directly; from then on every Change
        /// animates.
        /// </summary>
        private bool _shown;

        #region Constructor

        /// <summary>
        ///     Initializes a new instance of the <see cref="TabControlHoverForm" /> class.
        /// </summary>
        /// <param name="imageToShow">The image to show.</param>
        /// <param name="position">The screen position the form is centered on horizontally.</param>
        public TabControlHoverForm(Image imageToShow, Point position)
        {
            InitializeComponent();
            // Manual start position keeps the Location set by Change. The first Change takes the
            // non-animated branch because _shown is still false.
            StartPosition = FormStartPosition.Manual;
            DoubleBuffered = true;
            Change(imageToShow, position);
        }

        #endregion Constructor

        /// <summary>
        /// Returning true lets Show display the preview without taking focus from the active
        /// window.
        /// </summary>
        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        #region Public Methods

        /// <summary>
        ///     Changes the displayed image and position, animating when the form is already shown.
        /// </summary>
        /// <param name="imageToShow">The image to show.</param>
        /// <param name="position">The screen position the form is centered on horizontally.</param>
        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions when short on resources.")]
        public void Change(Image imageToShow, Point position)
        {
            if (imageToShow == null)
            {
                throw new ArgumentNullException("imageToShow");
            }

            // Any exception from sizing or layout is swallowed, so a failing Change keeps whatever
            // state it had already set.
            try
            {
                // First call: size the form to the image plus border and place it at once,
                // centered on position.X. For example, a 200-wide image at X 500 gives width 210
                // and left edge 395.
                if (!_shown)
                {
                    if (Width != imageToShow.Width + BorderWidth || Height != imageToShow.Height + BorderWidth)
                    {
                        Width = imageToShow.Width + BorderWidth;
                        Height = imageToShow.Height + BorderWidth;
                    }

                    Location = new Point(position.X - Width / 2, position.Y);
                    _currentImage = imageToShow;
                    _shown = true;
                    Invalidate();
                }
                else
                {
                    // Stops any fade in progress and forces full opacity so the content animation
                    // runs on a fully visible form; StartAnimation re-enables the timer.
                    _fadeTimer.Enabled = false;
                    Opacity = 1d;

                    // Size differs: both sizes are stored so each tick can interpolate between
                    // them, and the target position is centered on the new width.
                    if (Width != imageToShow.Width + BorderWidth || Height != imageToShow.Height + BorderWidth)
                    {
                        _oldSize = new Size(Width, Height);
                        _newSize = new Size(imageToShow.Width + BorderWidth, imageToShow.Height + BorderWidth);
                        _newPosition = new Point(position.X - _newSize.Width / 2, position.Y);
                    }
                    else
                    {
                        // Same size: only the X position may move. _newSize is reset to 0x0 so a
                        // target left over from an earlier resize isn't applied.
                        _newPosition = new Point(position.X - Width / 2, position.Y);
                        if (_newSize.Width != 0)
                        {
                            _newSize = new Size(0, 0);
                        }
                    }

                    // StartAnimation takes the current Location as the start point before the
                    // first tick runs.
                    _nextImage = imageToShow;
                    StartAnimation();
                }
            }
            catch
            {
            }
        }

        #endregion Public Methods

        #region Internal Methods

        /// <summary>
        /// Shows the form, then ramps Opacity up over timer ticks through StartFadeIn.
        /// </summary>
        internal void FadeIn()
        {
            Show();
            Opacity = 0d;
            StartFadeIn();
        }

        /// <summary>
        /// Fades out over timer ticks, and the form closes itself on the last step. Closing a
        /// modeless form disposes it, so the instance can't be shown again.
        /// </summary>
        internal void FadeOut()
        {
            StartFadeOut();
        }

        #endregion Internal Methods

        #region Overridden Methods

        [SuppressMessage("Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Susceptible to external exceptions when short on resources.")]
        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // Renders into an off-screen bitmap, copies it to the screen in one DrawImage, and
            // swallows any drawing failure.
            try
            {
                using (var b = new Bitmap(ClientSize.Width, ClientSize.Height, e.Graphics))
                {
                    using (var g = Graphics.FromImage(b))
                    {
                        g.Clear(ColorHelper.Darken(ThemeManager.CurrentTheme.EffectiveBaseColor, 30));
                        g.SmoothingMode = SmoothingMode.HighQuality;

                        // The image area is the form size minus the border. While a resize runs,
                        // this differs from the image sizes, so the current image is cropped to it
                        // through the source rectangle.
                        var imageWidth = Width - BorderWidth;
                        var imageHeight = Height - BorderWidth;

                        if (_currentImage != null)
                        {
                            g.DrawImage(_currentImage,
                                        5,
                                        5,
                                        new Rectangle(0, 0, imageWidth, imageHeight),
                                        GraphicsUnit.Pixel);
                        }

                        // While animating, the next image is blended over the current one with
                        // weight _factors[_fadeStep], e.g. 0.5 at step 4.
                        if (_animationState == AnimationState.Animating)
                        {
                            ImageHelper.DrawAlphaImageOffset(g,
                                                             _nextImage,
                                                             _factors[_fadeStep],
                                                             5,
                                                             5,
                                                             imageWidth,
                                                             imageHeight);
                        }

                        e.Graphics.DrawImage(b, 0, 0, ClientSize.Width, ClientSize.Height);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Left empty because OnPaint covers the whole client area with its own bitmap, so no
        /// separate background erase is needed.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        #endregion Overridden Methods

        #region Private Methods

        /// <summary>
        /// Advances the active mode by one timer tick. Animating moves one step per tick and
        /// finishes on reaching step 8. Fades start at step 1 and move two steps per tick, so
        /// opacity takes 0.04839, 0.24194, 0.75806 and 0.95161 (inverted for fade-out). The step
        /// then reaches 9 and the matching finish method runs.
        /// </summary>
        private void FadeTimerTick(object sender, EventArgs e)
        {
            switch (_animationState)
            {
                case AnimationState.None:
                    _fadeTimer.Enabled = false;
                    break;
                case AnimationState.Animating:
                    _fadeStep++;
                    if (_fadeStep >= 8)
                    {
                        // Snaps to the exact target size, since the intermediate sizes are
                        // truncated to int.
                        if (_newSize.Width != 0)
                        {
                            Size = _newSize;
                        }
                        FinishAnimation();
                        return;
                    }

                    if (_newSize.Width != 0)
                    {
                        // Linear interpolation weighted by the easing factor. For example, going
                        // from 200x100 to 300x150 at step 4 (factor 0.5) gives 250x125.
                        var width = _oldSize.Width + (int)((_newSize.Width - _oldSize.Width) * _factors[_fadeStep]);
                        var height = _oldSize.Height + (int)((_newSize.Height - _oldSize.Height) * _factors[_fadeStep]);
                        Size = new Size(width, height);
                    }

                    // Only X slides; Y stays at the starting Y until FinishAnimation moves the
                    // form to _newPosition.
                    Location = new Point(_lastPosition.X + (int)((_newPosition.X - _lastPosition.X) * _factors[_fadeStep]),
                                         _lastPosition.Y);

                    // Paints synchronously through a fresh Graphics instead of calling Invalidate,
                    // so each frame appears on this tick rather than whenever a queued paint is
                    // processed.
                    using (var g = CreateGraphics())
                    {
                        using (var args = new PaintEventArgs(g, ClientRectangle))
                        {
                            OnPaint(args);
                        }
                    }
                    break;
                case AnimationState.FadingIn:
                    _fadeStep += 2;
                    if (_fadeStep >= 8)
                    {
                        FinishFadeIn();
                        return;
                    }
                    Opacity = _factors[_fadeStep];
                    break;
                case AnimationState.FadingOut:
                    _fadeStep += 2;
                    if (_fadeStep >= 8)
                    {
                        FinishFadeOut();
                        return;
                    }
                    Opacity = 1f - _factors[_fadeStep];
                    break;
            }
        }

        /// <summary>
        /// Ends the content animation: the next image becomes current, the form snaps to the target
        /// position, and a full repaint shows the image without blending.
        /// </summary>
        private void FinishAnimation()
        {
            _animationState = AnimationState.None;
            _fadeTimer.Enabled = false;
            _fadeStep = 0;
            Location = _newPosition;
            _currentImage = _nextImage;
            Invalidate();
        }

        private void FinishFadeIn()
        {
            _animationState = AnimationState.None;
            _fadeTimer.Enabled = false;
            _fadeStep = 0;
            Opacity = 1d;
        }

        private void FinishFadeOut()
        {
            Close();
        }

        /// <summary>
        /// Called from Change after the targets are set. The direct tick call renders the first
        /// step at once instead of waiting a 20 ms interval.
        /// </summary>
        private void StartAnimation()
        {
            _lastPosition = Location;
            _animationState = AnimationState.Animating;
            _fadeTimer.Enabled = true;
            FadeTimerTick(null, null);
        }

        /// <summary>
        /// Starts at step 1 so the form is already slightly visible; each tick then adds 2.
        /// </summary>
        private void StartFadeIn()
        {
            Opacity = _factors[1];
            _animationState = AnimationState.FadingIn;
            _fadeStep = 1;
            _fadeTimer.Enabled = true;
        }

        private void StartFadeOut()
        {
            // Mirror of StartFadeIn: opacity begins just below 1 and each tick lowers it by the
            // inverted factor.
            Opacity = 1f - _factors[1];
            _animationState = AnimationState.FadingOut;
            _fadeStep = 1;
            _fadeTimer.Enabled = true;
        }

        #endregion Private Methods

        #region Nested Types

        /// <summary>
        /// Mode driven by _fadeTimer: None is idle, Animating covers blending, resizing and
        /// sliding, and FadingIn and FadingOut are opacity ramps.
        /// </summary>
        private enum AnimationState
        {
            None = 0,
            Animating = 1,
            FadingIn = 2,
            FadingOut = 3
        }

        #endregion Nested Types

        #region Deisgner

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Single 20 ms timer shared by all modes. It is created with components, so Dispose
        /// releases it.
        /// </summary>
        private Timer _fadeTimer;

        #endregion Deisgner

        #region Windows designer code

        /// <summary>
        ///     Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing">
        ///     <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only
        ///     unmanaged resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [SuppressMessage("Microsoft.Mobility",
            "CA1601:DoNotUseTimersThatPreventPowerStateChanges",
            Justification = "The timer spends most of it's time in a disabled state")]
        private void InitializeComponent()
        {
            components = new Container();
            _fadeTimer = new Timer(components);
            SuspendLayout();
            // 
            // _fadeTimer
            // 
            _fadeTimer.Interval = 20;
            _fadeTimer.Tick += FadeTimerTick;
            // 
            // TabControlHoverForm
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.Fuchsia;
            ClientSize = new Size(225, 225);
            FormBorderStyle = FormBorderStyle.None;
            ShowIcon = false;
            ShowInTaskbar = false;
            SizeGripStyle = SizeGripStyle.Hide;
            ResumeLayout(false);
        }

        #endregion
    }
}
