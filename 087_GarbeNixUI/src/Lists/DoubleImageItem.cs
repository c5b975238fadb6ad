using System.Drawing;

namespace GarbeNix.UI.Lists
{
    /// <summary>
    /// A list item with text, up to two images and a caller's object in Tag.
    /// </summary>
    public class DoubleImageItem : IDoubleImageItem
    {
        public DoubleImageItem(string text, Image firstImage, Image secondImage, object tag)
        {
            this.Text = text;
            this.FirstImage = firstImage;
            this.SecondImage = secondImage;
            this.Tag = tag;
        }

        public Image FirstImage { get; private set; }
        public Image SecondImage { get; private set; }
        public object Tag { get; set; }
        public string Text { get; private set; }

        public override string ToString()
        {
            return this.Text;
        }
    }
}
