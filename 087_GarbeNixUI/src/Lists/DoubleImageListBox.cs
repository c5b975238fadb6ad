namespace GarbeNix.UI.Lists
{
    using System.Drawing;

    /// <summary>
    /// A list box of <see cref="DoubleImageItem"/>s drawn by the double-image renderer.
    /// </summary>
    public class DoubleImageListBox : GenericSizableListBox<DoubleImageItem>
    {
        public DoubleImageListBox()
        {
            this.DoubleBuffered = true;
            this.BackColor = Color.White;
            this.Font = new Font("Segoe UI", 9F);
            this.Renderer = new DoubleImageListBoxRenderer<DoubleImageItem>();
        }
    }
}
