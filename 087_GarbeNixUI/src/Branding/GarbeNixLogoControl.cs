/*
 * A Windows Forms control that clears to BackColor and draws GarbeNixLogo inset by BorderPadding
 * on every side, repainting when the padding or its size changes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Branding
{
	public sealed class GarbeNixLogoControl : OptimizedDoubleBufferControl
	{
		private int _borderPadding = 32;

		public int BorderPadding
		{
			get { return _borderPadding; }
			set
			{
				// Only a real change triggers a repaint.
				if (_borderPadding != value)
				{
					_borderPadding = value;
					Invalidate();
				}
			}
		}

		public GarbeNixLogoControl()
		{
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			BackColor = Color.White;
		}

		protected override void DoPainting(Graphics graphics)
		{
			if (graphics == null) throw new ArgumentNullException("graphics");

			graphics.Clear(BackColor);

			// Example: a 300x400 control with padding 32 gives a 236x336 box at (32,32), drawn
			// fully opaque.
			GarbeNixLogo.DrawLogo(
				graphics,
				new Size(Size.Width - BorderPadding * 2, Size.Height - BorderPadding * 2),
				new Point(BorderPadding, BorderPadding),
				255);
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			Invalidate();
		}
	}
}
