using System;
using System.Drawing;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Measuring data for one item of a generic sizable list box; ClientRectangle is the width
    /// available to the item.
    /// </summary>
    public class GenericSizableListBoxMeasureItemEventArgs<T> : EventArgs
    {
        public GenericSizableListBoxMeasureItemEventArgs(Graphics graphics, Font font, T item, Rectangle clientRectangle)
        {
            this.Graphics = graphics;
            this.Font = font;
            this.Item = item;
            this.ClientRectangle = clientRectangle;
        }

        public Rectangle ClientRectangle { get; private set; }
        public Font Font { get; private set; }
        public Graphics Graphics { get; private set; }
        public T Item { get; private set; }
    }
}
