using System;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    /// An image button that never takes the focus: it draws its normal image, or the hot image
    /// while the mouse is over it, and raises Click.
    /// </summary>
    public class InertButton : Control
    {
        private readonly Image _image;
        private readonly Image _hotImage;
        private bool _hot;

        public InertButton(Image image, Image hotImage)
        {
            this._image = image;
            this._hotImage = hotImage;
            this.SetStyle(ControlStyles.Selectable, false);
            this.SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            this.BackColor = Color.Transparent;
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            this._hot = true;
            this.Invalidate();
            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this._hot = false;
            this.Invalidate();
            base.OnMouseLeave(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Image image = (this._hot && this._hotImage != null) ? this._hotImage : this._image;
            if (image != null)
            {
                e.Graphics.DrawImage(image, (this.Width - image.Width) / 2, (this.Height - image.Height) / 2, image.Width, image.Height);
            }
        }
    }
}
