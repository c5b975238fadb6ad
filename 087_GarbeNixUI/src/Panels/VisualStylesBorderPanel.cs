/*
 * Panel that paints a one-pixel border with the themed text box colors when visual styles are
 * supported, and otherwise a white background with the system window frame color.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace GarbeNix.UI.Panels
{
    public class VisualStylesBorderPanel : Panel
    {
        public VisualStylesBorderPanel()
        {
            // The 1-pixel padding keeps docked children inside the border drawn in OnPaint.
            Padding = new Padding(1, 1, 1, 1);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            if (VisualStyleRenderer.IsSupported)
            {
                // The renderer uses the normal text edit element, so the fill and border colors
                // follow the current theme's text box.
                VisualStyleRenderer renderer = new VisualStyleRenderer(VisualStyleElement.TextBox.TextEdit.Normal);
                e.Graphics.Clear(renderer.GetColor(ColorProperty.FillColor));

                using (Pen pen = new Pen(renderer.GetColor(ColorProperty.BorderColor)))
                {
                    // Width and height are reduced by 1 because DrawRectangle with a 1-pixel pen
                    // covers one extra pixel on the right and bottom.
                    e.Graphics.DrawRectangle(pen,
                                             new Rectangle(ClientRectangle.Location,
                                                           new Size(ClientRectangle.Width - 1,
                                                                    ClientRectangle.Height - 1)));
                }
            }
            else
            {
                e.Graphics.Clear(Color.White);
                e.Graphics.DrawRectangle(SystemPens.WindowFrame,
                                         new Rectangle(ClientRectangle.Location,
                                                       new Size(ClientRectangle.Width - 1,
                                                                ClientRectangle.Height - 1)));
            }
        }
    }
}
