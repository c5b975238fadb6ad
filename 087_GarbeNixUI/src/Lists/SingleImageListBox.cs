/*
 * Base for list boxes of image-and-title items. It turns on double buffering, a white background,
 * a 9 pt Segoe UI font and single selection, and it installs the renderer that draws and measures
 * every row.
 */
namespace GarbeNix.UI.Lists
{
    using System.Drawing;
    using GarbeNix.UI.Events;
    using GarbeNix.UI.Helper;

    /// <summary>Lists an image with a title in each item.</summary>
    public abstract class SingleImageListBox<T> : GenericSizableListBox<T>
        where T : class, IImageItem
    {
        /// <summary>Constructor.</summary>
        protected SingleImageListBox()
        {
            this.DoubleBuffered = true;
            this.BackColor = Color.White;
            this.Font = new Font("Segoe UI", 9F);
            this.AllowMultiSelect = false;

            this.Renderer = new SingleImageListBoxRenderer<T>();
        }
    }
}
