using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Drawing data for one item of a generic sizable list box.
    /// </summary>
    public class GenericSizableListBoxDrawItemEventArgs<T> : DrawItemEventArgs
    {
        public GenericSizableListBoxDrawItemEventArgs(Graphics graphics, Font font, Rectangle bounds, T item, DrawItemState state,
            MouseButtons mouseButtons, Color foreColor, Color backColor)
            : base(graphics, font, bounds, -1, state, foreColor, backColor)
        {
            this.Item = item;
            this.MouseButtons = mouseButtons;
        }

        public T Item { get; private set; }
        public MouseButtons MouseButtons { get; private set; }
    }
}
