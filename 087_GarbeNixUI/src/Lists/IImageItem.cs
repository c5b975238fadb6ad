/*
 * A list item that has an image and a title.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;

namespace GarbeNix.UI.Lists
{
    public interface IImageItem
    {
        Image Image { get; }
        string Title { get; }
    }
}
