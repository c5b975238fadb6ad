using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Helper
{
	/// <summary>
	/// Extension methods for <see cref="RectangleF"/>.
	/// </summary>
	public static class RectangleFExtensions
	{
		/// <summary>
		/// Applies the padding.
		/// </summary>
		/// <param name="source">The source.</param>
		/// <param name="padding">The padding.</param>
		/// <returns>A padded Rectangle</returns>
		public static RectangleF ApplyPadding(this RectangleF source, Padding padding)
		{
			// Padding is integer, so float rectangles are shifted by whole units only, and nothing
			// is clamped.
			return new RectangleF(
				source.Left + padding.Left,
				source.Top + padding.Top,
				source.Width - padding.Horizontal,
				source.Height - padding.Vertical);
		}
	}
}
