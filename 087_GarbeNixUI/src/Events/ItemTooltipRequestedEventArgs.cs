using System;
using System.Drawing;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Asks the handler for the tooltip of a hovered item; no tooltip shows while Content stays empty.
    /// </summary>
    public class ItemTooltipRequestedEventArgs<T> : EventArgs
    {
        public ItemTooltipRequestedEventArgs(T item)
        {
            this.Item = item;
        }

        public string Content { get; set; }
        public Image Image { get; set; }
        public bool IsMarkup { get; set; }
        public T Item { get; private set; }
        public int Timeout { get; set; }
    }
}
