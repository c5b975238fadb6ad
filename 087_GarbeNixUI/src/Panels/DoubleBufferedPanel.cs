/*
 * Panel that paints with double buffering and, when BorderStyle is FixedSingle and the native
 * helpers are available, draws its one-pixel border in BorderColor.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Panels
{
    public class DoubleBufferedPanel : Panel
    {
        public DoubleBufferedPanel()
        {
            BorderColor = Color.Black;
            DoubleBuffered = true;

            SetStyle(ControlStyles.DoubleBuffer, true);
            // Background erasing stays in its own message rather than being folded into WM_PAINT.
            SetStyle(ControlStyles.AllPaintingInWmPaint, false);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        }

        public Color BorderColor { get; set; }

        protected sealed override bool DoubleBuffered
        {
            get { return base.DoubleBuffered; }
            set { base.DoubleBuffered = value; }
        }

        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults",
            MessageId = "GarbeNix.UI.Helper.NativeMethods.ReleaseDC(System.IntPtr,System.IntPtr)",
            Justification = "No sensible alternative action available.")]
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            if (BorderStyle == BorderStyle.FixedSingle && NativeMethods.IsAvailable)
            {
                // A window DC includes the non-client area, so the Width by Height rectangle from
                // 0,0 traces the window's outer edge, where the border sits.
                IntPtr hdc = NativeMethods.GetWindowDC(Handle);
                Graphics graphics = Graphics.FromHdc(hdc);
                ControlPaint.DrawBorder(graphics, new Rectangle(0, 0, Width, Height), BorderColor, 1, ButtonBorderStyle.Solid,
                    BorderColor, 1, ButtonBorderStyle.Solid, BorderColor, 1, ButtonBorderStyle.Solid, BorderColor, 1,
                    ButtonBorderStyle.Solid);
                // The Graphics draws through the DC, so it is disposed before the DC is released.
                graphics.Dispose();
                NativeMethods.ReleaseDC(Handle, hdc);
            }
        }
    }
}
