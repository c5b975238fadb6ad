/*
 * Carries the DoubleImageItem being hovered to event handlers, which can fill in a tip image, tip
 * text and whether that text is markup. The item is fixed at construction, while the tip values
 * start unset.
 */
using System;
using System.Drawing;

namespace GarbeNix.UI.Lists
{
    public class DoubleImageItemHoverEventArgs : EventArgs
    {
        private DoubleImageItem item;
        private Image tipImage;
        private string tipText;

        public DoubleImageItemHoverEventArgs(DoubleImageItem item)
        {
            Item = item;
        }

        public DoubleImageItem Item
        {
            get { return item; }
            private set { item = value; }
        }

        public Image TipImage
        {
            get { return tipImage; }
            set { tipImage = value; }
        }

        public string TipText
        {
            get { return tipText; }
            set { tipText = value; }
        }

        public bool TipTextIsMarkup { get; set; }
    }
}
