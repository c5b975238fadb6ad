using System.Diagnostics.CodeAnalysis;
using System.Drawing;

namespace GarbeNix.UI.Lists
{
    /// <summary>
    /// Item with two images and text.
    /// </summary>
    public interface IDoubleImageItem
    {
        /// <summary>
        /// Left hand image (small)
        /// </summary>
        Image FirstImage { get; }
        /// <summary>
        /// Right hand image (large)
        /// </summary>
        Image SecondImage { get; }
        string Text { get; }
    }
}
