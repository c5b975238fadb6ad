/*
 * Default item renderer used by GenericSizableListBox: it draws each item's ToString text, with a
 * highlight fill when selected, and measures row height as that text wrapped to the list's client
 * width. DrawItem and MeasureItem are virtual so derived renderers can replace either.
 */
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Events;

namespace GarbeNix.UI.Lists {
    public class GenericSizableListBoxRenderer<T>
        where T : class {
        public virtual void DrawItem(GenericSizableListBoxDrawItemEventArgs<T> e) {
            if (e == null) {
                return;
            }

            e.DrawBackground();
            e.DrawFocusRectangle();
            Rectangle textBounds = e.Bounds;
            Color textColor = SystemColors.ControlText;
            // This is a flag test, so a selected item that is also hot-lit (hovered) still gets
            // the highlight fill here.
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected) {
                using (var brush = new SolidBrush(SystemColors.Highlight)) {
                    e.Graphics.FillRectangle(brush, e.Bounds);
                }

                textColor = SystemColors.HighlightText;
            }

            using (var textBrush = new SolidBrush(textColor)) {
                e.Graphics.DrawString(e.Item.ToString(), e.Font, textBrush, textBounds);
            }
        }

        public virtual int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<T> e) {
            if (e == null) {
                // Null arguments get a fixed 16-pixel row.
                return 16;
            }

            // Wrapping to the client width makes long text span several lines, so the returned
            // height grows with the text.
            SizeF size = e.Graphics.MeasureString(e.Item.ToString(), e.Font, e.ClientRectangle.Width);
            return (int)size.Height;
        }
    }
}
