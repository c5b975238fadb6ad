/*
 * Holds a second piece of vector artwork as a static GeometrySegmentGroup, plus a control that
 * displays it. WorkbenchIcon.Draw passes every request straight to that group, which does the
 * scaling and filling. WorkbenchIconControl clears to its BackColor and calls Draw with the client
 * area inset by BorderPadding on each side, at full opacity and with no monochrome colour. It
 * repaints whenever its padding or size changes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.DisplayElements;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Branding
{
	public static class WorkbenchIcon
	{
		/// <summary>
		/// Built once when the class is first used and shared by every Draw call. The constructor
		/// rectangle is the frame for the entries. Each of the eight braced entries goes to the
		/// group's Add as a point array, a byte array, a colour and three floats, exactly as
		/// written. Five entries share the grey-blue colour (120,142,146) with 0.4 as the first
		/// float, and the other three use their own colours with 1.
		/// </summary>
		private static readonly GeometrySegmentGroup segmentGroup =
			new GeometrySegmentGroup(new RectangleF(1.912f, 1.124f, 27.062f, 27.317f))
			{
				{
					new PointF[]
					{
						new PointF(0.031f, 5.347f),
						new PointF(0.688f, 4.795f),
						new PointF(1.625f, 4.163f),
						new PointF(2.991f, 3.488f),
						new PointF(9.278f, 0.487f),
						new PointF(16.097f, -0.094f),
						new PointF(18.523f, 1.246f),
						new PointF(17.791f, 0.806f),
						new PointF(14.506f, -0.807f),
						new PointF(7.832f, 0.201f),
						new PointF(3.531f, 2.061f),
						new PointF(2.12f, 2.716f),
						new PointF(1.151f, 3.268f),
						new PointF(0.372f, 4.151f),
						new PointF(0.034f, 4.618f),
						new PointF(-0.057f, 5.014f),
						new PointF(0.031f, 5.347f),
					},
					new byte[] { 0, 3, 3, 3, 3, 3, 3, 1, 3, 3, 3, 3, 3, 3, 3, 3, 3 },
					Color.FromArgb(255, 120, 142, 146), 0.4000000059604645f, 4.584f, 1.931f
				},
				{
					new PointF[]
					{
						new PointF(13.884f, 1.04f),
						new PointF(12.464f, 0.65f),
						new PointF(11.875f, 0.414f),
						new PointF(10.956f, 0f),
						new PointF(11.231f, 0.562f),
						new PointF(11.274f, 0.643f),
						new PointF(11.797f, 1.632f),
						new PointF(11.231f, 1.81f),
						new PointF(9.908f, 2.232f),
						new PointF(8.203f, 2.51f),
						new PointF(4.865f, 3.052f),
						new PointF(2.003f, 2.722f),
						new PointF(1.68f, 1.508f),
						new PointF(1.592f, 1.174f),
						new PointF(1.683f, 0.779f),
						new PointF(2.021f, 0.311f),
						new PointF(1.463f, 1.048f),
						new PointF(1.155f, 1.52f),
						new PointF(0.971f, 1.804f),
						new PointF(0.82f, 2.054f),
						new PointF(0.681f, 2.302f),
						new PointF(0.526f, 2.598f),
						new PointF(0.271f, 3.088f),
						new PointF(0.177f, 3.29f),
						new PointF(-0.436f, 4.806f),
						new PointF(0.582f, 5.874f),
						new PointF(2.666f, 6.4f),
						new PointF(3.756f, 6.676f),
						new PointF(5.137f, 6.802f),
						new PointF(6.742f, 6.762f),
						new PointF(8.624f, 6.716f),
						new PointF(10.798f, 6.448f),
						new PointF(13.159f, 5.922f),
						new PointF(13.228f, 6.724f),
						new PointF(13.235f, 6.834f),
						new PointF(13.311f, 8.196f),
						new PointF(14.619f, 6.79f),
						new PointF(15.14f, 6.084f),
						new PointF(15.941f, 4.908f),
						new PointF(16.167f, 4.562f),
						new PointF(16.357f, 4.244f),
						new PointF(16.519f, 3.944f),
						new PointF(16.786f, 3.452f),
						new PointF(16.965f, 3.034f),
						new PointF(17.111f, 2.654f),
						new PointF(17.237f, 2.326f),
						new PointF(17.342f, 2.023f),
						new PointF(17.424f, 1.768f),
						new PointF(15.802f, 1.506f),
						new PointF(15.1f, 1.344f),
						new PointF(13.884f, 1.04f),
					},
					new byte[]
					{
						0, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 1, 3, 3, 3, 3, 3, 3, 1, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3,
						3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3,
					},
					Color.FromArgb(255, 224, 229, 90), 1f, 2.935f, 5.771f
				},
				{
					new PointF[]
					{
						new PointF(9.499f, 2.804f),
						new PointF(8.675f, 0.635f),
						new PointF(5.019f, -0.172f),
						new PointF(0.592f, 0.03f),
						new PointF(0.446f, 0.409f),
						new PointF(0.268f, 0.827f),
						new PointF(0f, 1.321f),
						new PointF(4.819f, 0.616f),
						new PointF(8.853f, 1.062f),
						new PointF(9.52f, 2.88f),
					},
					new byte[] { 0, 3, 3, 3, 3, 3, 3, 3, 3, 131 },
					Color.FromArgb(255, 120, 142, 146), 0.4000000059604645f, 19.454f, 8.395f
				},
				{
					new PointF[]
					{
						new PointF(1.09f, 5.138f),
						new PointF(1.392f, 4.618f),
						new PointF(1.889f, 4.014f),
						new PointF(2.704f, 3.334f),
						new PointF(4.137f, 2.194f),
						new PointF(5.869f, 1.2f),
						new PointF(7.74f, 0.36f),
						new PointF(6.135f, 0.4f),
						new PointF(4.754f, 0.275f),
						new PointF(3.664f, -0.001f),
						new PointF(3.131f, 0.285f),
						new PointF(2.626f, 0.583f),
						new PointF(2.158f, 0.894f),
						new PointF(0.844f, 1.882f),
						new PointF(-0.025f, 2.758f),
						new PointF(0.001f, 3.826f),
						new PointF(0.121f, 4.37f),
						new PointF(0.503f, 4.804f),
						new PointF(1.09f, 5.138f),
					},
					new byte[] { 0, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3 },
					Color.FromArgb(255, 120, 142, 146), 0.4000000059604645f, 1.937f, 12.172f
				},
				{
					new PointF[]
					{
						new PointF(22.666f, 0.712f),
						new PointF(20.562f, 0.364f),
						new PointF(19.985f, 0.251f),
						new PointF(18.721f, 0f),
						new PointF(19.208f, 0.738f),
						new PointF(19.222f, 0.761f),
						new PointF(19.951f, 1.958f),
						new PointF(12.759f, 5.272f),
						new PointF(4.131f, 6.288f),
						new PointF(1.09f, 4.556f),
						new PointF(0.502f, 4.222f),
						new PointF(0.121f, 3.787f),
						new PointF(0f, 3.244f),
						new PointF(0.038f, 3.528f),
						new PointF(0.087f, 3.858f),
						new PointF(0.142f, 4.188f),
						new PointF(0.201f, 4.549f),
						new PointF(0.268f, 4.91f),
						new PointF(0.329f, 5.218f),
						new PointF(0.443f, 5.622f),
						new PointF(0.59f, 6.165f),
						new PointF(0.726f, 6.565f),
						new PointF(0.746f, 6.62f),
						new PointF(1.317f, 7.943f),
						new PointF(3.18f, 8.747f),
						new PointF(5.763f, 9.045f),
						new PointF(7.258f, 9.217f),
						new PointF(8.992f, 9.218f),
						new PointF(10.869f, 9.046f),
						new PointF(14.069f, 8.751f),
						new PointF(17.664f, 7.96f),
						new PointF(21.132f, 6.662f),
						new PointF(21.085f, 7.462f),
						new PointF(21.071f, 7.561f),
						new PointF(20.914f, 8.769f),
						new PointF(21.839f, 7.808f),
						new PointF(22.396f, 7.155f),
						new PointF(22.937f, 6.441f),
						new PointF(23.167f, 6.138f),
						new PointF(23.397f, 5.816f),
						new PointF(23.648f, 5.46f),
						new PointF(23.705f, 5.38f),
						new PointF(23.759f, 5.304f),
						new PointF(23.818f, 5.219f),
						new PointF(24.954f, 3.529f),
						new PointF(25.395f, 2.268f),
						new PointF(25.748f, 1.255f),
						new PointF(24.954f, 1.091f),
						new PointF(24.375f, 0.994f),
						new PointF(22.666f, 0.712f),
					},
					new byte[]
					{
						0, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 1, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3,
						3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3,
					},
					Color.FromArgb(255, 157, 217, 220), 1f, 1.937f, 12.755f
				},
				{
					new PointF[]
					{
						new PointF(0.712f, 0f),
						new PointF(0.461f, 0.356f),
						new PointF(0.231f, 0.678f),
						new PointF(0f, 0.981f),
						new PointF(2.086f, 1.169f),
						new PointF(3.306f, 1.879f),
						new PointF(2.875f, 3.06f),
						new PointF(3.509f, 1.531f),
						new PointF(2.566f, 0.518f),
						new PointF(0.712f, 0f),
					},
					new byte[] { 0, 3, 3, 3, 3, 3, 3, 3, 3, 3 },
					Color.FromArgb(255, 120, 142, 146), 0.4000000059604645f, 24.873f, 18.215f
				},
				{
					new PointF[]
					{
						new PointF(6.23f, 0.263f),
						new PointF(6.405f, 0.173f),
						new PointF(6.583f, 0.087f),
						new PointF(6.76f, 0.002f),
						new PointF(4.883f, 0.174f),
						new PointF(3.149f, 0.173f),
						new PointF(1.654f, 0.001f),
						new PointF(0.025f, 1.174f),
						new PointF(-0.432f, 2.288f),
						new PointF(0.421f, 3.204f),
						new PointF(0.968f, 3.616f),
						new PointF(1.734f, 3.882f),
						new PointF(2.642f, 4.036f),
						new PointF(2.494f, 2.668f),
						new PointF(4.562f, 1.136f),
						new PointF(6.23f, 0.263f),
					},
					new byte[] { 0, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3 },
					Color.FromArgb(255, 120, 142, 146), 0.4000000059604645f, 6.045f, 21.799f
				},
				{
					new PointF[]
					{
						new PointF(15.66f, 0.578f),
						new PointF(13.92f, 0.35f),
						new PointF(13.201f, 0.219f),
						new PointF(12.012f, 0f),
						new PointF(12.355f, 0.644f),
						new PointF(12.355f, 0.644f),
						new PointF(12.774f, 1.452f),
						new PointF(9.31f, 2.489f),
						new PointF(5.059f, 3.141f),
						new PointF(2.221f, 2.658f),
						new PointF(1.313f, 2.504f),
						new PointF(0.547f, 2.236f),
						new PointF(0f, 1.825f),
						new PointF(0.053f, 1.873f),
						new PointF(0.482f, 2.224f),
						new PointF(0.742f, 2.437f),
						new PointF(0.966f, 2.609f),
						new PointF(1.198f, 2.776f),
						new PointF(1.475f, 2.964f),
						new PointF(1.931f, 3.269f),
						new PointF(2.192f, 3.418f),
						new PointF(2.506f, 3.591f),
						new PointF(2.815f, 3.755f),
						new PointF(3.043f, 3.875f),
						new PointF(3.268f, 3.992f),
						new PointF(3.466f, 4.091f),
						new PointF(6.373f, 5.263f),
						new PointF(10.721f, 4.48f),
						new PointF(13.054f, 3.91f),
						new PointF(12.941f, 4.229f),
						new PointF(12.928f, 4.258f),
						new PointF(12.761f, 4.61f),
						new PointF(13.725f, 4.13f),
						new PointF(14.272f, 3.787f),
						new PointF(15.209f, 3.17f),
						new PointF(16.5f, 2.299f),
						new PointF(17.38f, 1.507f),
						new PointF(18.087f, 0.87f),
						new PointF(17.279f, 0.766f),
						new PointF(16.47f, 0.679f),
						new PointF(15.66f, 0.578f),
					},
					new byte[]
					{
						0, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 1, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3,
						3, 3, 3, 3, 3, 3, 3,
					},
					Color.FromArgb(255, 67, 149, 209), 1f, 6.466f, 23.178f
				},
			};

		/// <summary>
		/// All arguments pass unchanged to the shared group, which decides how alpha and an
		/// optional monochromeColor affect the fill.
		/// </summary>
		public static void Draw(Graphics graphics, SizeF size, PointF location, int alpha, Color? monochromeColor)
		{
			segmentGroup.Draw(graphics, size, location, alpha, monochromeColor);
		}
	}

	/// <summary>
	/// Same layout and repaint rules as GarbeNixLogoControl, but it draws WorkbenchIcon with float
	/// geometry.
	/// </summary>
	public sealed class WorkbenchIconControl : OptimizedDoubleBufferControl
	{
		private int _borderPadding = 32;

		public int BorderPadding
		{
			get { return _borderPadding; }
			set
			{
				// Assigning the current value does nothing, so it causes no repaint.
				if (_borderPadding != value)
				{
					_borderPadding = value;
					Invalidate();
				}
			}
		}

		public WorkbenchIconControl()
		{
			// Double buffering draws off-screen and then copies to the screen, which avoids
			// flicker from the Clear before the icon is drawn.
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			BackColor = Color.White;
		}

		protected override void DoPainting(Graphics graphics)
		{
			if (graphics == null) throw new ArgumentNullException("graphics");

			// The whole surface is repainted, so clearing removes the previous frame where the
			// icon does not cover it.
			graphics.Clear(BackColor);

			// Example: a 200x150 control with padding 32 gives a 136x86 box at (32,32); alpha 255
			// and a null monochromeColor are passed.
			WorkbenchIcon.Draw(
				graphics,
				new SizeF(Size.Width - BorderPadding * 2, Size.Height - BorderPadding * 2),
				new PointF(BorderPadding, BorderPadding),
				255,
				null);
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			// The base call comes first so normal SizeChanged handling still runs; Invalidate then
			// redraws the icon at the new size.
			base.OnSizeChanged(e);
			Invalidate();
		}
	}
}
