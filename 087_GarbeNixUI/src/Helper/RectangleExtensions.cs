using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Helper
{
	/// <summary>
	/// Extension methods for <see cref="Rectangle"/>.
	/// </summary>
	public static class RectangleExtensions
	{
		/// <summary>
		/// Applies the padding.
		/// </summary>
		/// <param name="source">The source.</param>
		/// <param name="padding">The padding.</param>
		/// <returns>A padded rectangle.</returns>
		public static Rectangle ApplyPadding(this Rectangle source, Padding padding)
		{
			// Nothing is clamped: if the padding exceeds the size, the width or height becomes
			// negative.
			return new Rectangle(
				source.Left + padding.Left,
				source.Top + padding.Top,
				source.Width - padding.Horizontal,
				source.Height - padding.Vertical);
		}

		/// <summary>
		/// Calculates the area of this rectangle.
		/// </summary>
		/// <param name="rect">The rect.</param>
		/// <returns>The area of this rectangle.</returns>
		public static int Area(this Rectangle rect)
		{
			// The result can overflow int for very large sizes, and it is negative if exactly one
			// side is negative.
			return rect.Width * rect.Height;
		}

		/// <summary>
		/// Gets a rectangle vertically centered within the provided rectangle.
		/// </summary>
		/// <param name="parentRect">The parent rectangle.</param>
		/// <param name="height">The height.</param>
		/// <returns>A rectangle, vertically centered in the middle of the parent rectangle.</returns>
		public static Rectangle GetVerticallyCenteredRect(this Rectangle parentRect, int height)
		{
			// Integer division. For example, height 30 inside 50 gives a padding of 10 top and
			// bottom and 5 left and right, so the result is 20 high, not exactly the requested
			// height when the difference is odd.
			int padding = (parentRect.Height - height) / 2;
			var newPadding = new Padding(padding / 2, padding, padding / 2, padding);
			return parentRect.ApplyPadding(newPadding);
		}
	}
}
