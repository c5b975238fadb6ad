using System.Drawing;

namespace GarbeNix.UI.Input
{
    /// <summary>
    /// An <see cref="ImageCombo"/> item: text with an optional image drawn before it.
    /// </summary>
    public class ImageComboItem
    {
        public ImageComboItem(string text, Image image)
        {
            this.Text = text;
            this.Image = image;
        }

        public Image Image { get; set; }
        public object Tag { get; set; }
        public string Text { get; set; }

        public override string ToString()
        {
            return this.Text;
        }
    }
}
