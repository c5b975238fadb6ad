/*
 * Panel that places its child controls left to right in wrapping rows, with 12-pixel margins and
 * gaps. Placement reruns on each resize and layout pass, reports column and row to
 * IGridPositionable children, and sets AutoScrollMinSize so the panel scrolls when the rows
 * overflow.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.Panels
{
    public sealed class FlowLayout : Panel
    {
        /// <summary>
        /// The margin from the panel's left and top edges.
        /// </summary>
        private const int MinimumX = 12;
        /// <summary>
        /// The gap between controls and between rows.
        /// </summary>
        private const int PaddingLength = 12;

        public FlowLayout()
        {
            BackColor = Color.White;
            DoubleBuffered = true;
            AutoScroll = true;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            OnResize(levent);
            base.OnLayout(levent);
        }

        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);

            int x = MinimumX;
            int y = MinimumX;
            int rowHeight = 0;
            int maximumWidthAcrossRow = ClientRectangle.Width - MinimumX;
            int rowX = 0;
            int rowY = 0;

            foreach (Control control in Controls)
            {
                // A row's first control never wraps, so an over-wide control gets a row to itself.
                // At client width 300 the limit is 288: 100-pixel controls go to x 12 and 124, and
                // a third wraps since 236 + 100 > 288.
                if (x > MinimumX && control.Width + x > maximumWidthAcrossRow)
                {
                    x = MinimumX;
                    y += rowHeight + PaddingLength;
                    rowHeight = 0;
                    rowX = 0;
                    rowY++;
                }

                // Adding AutoScrollPosition.Y, which is zero or negative, keeps positions correct
                // while the panel is scrolled.
                if (control.Location.X != x || control.Location.Y != y + AutoScrollPosition.Y)
                {
                    control.Location = new Point(x, y + AutoScrollPosition.Y);
                }

                IGridPositionable gridPositionable = control as IGridPositionable;

                if (gridPositionable != null)
                {
                    gridPositionable.GridPosition = new Point(rowX, rowY);
                }

                rowX++;
                x += control.Width + PaddingLength;
                rowHeight = Math.Max(rowHeight, control.Height);
            }

            AutoScrollMinSize = new Size(ClientRectangle.Width - MinimumX, y + rowHeight + MinimumX);
        }

        protected override void OnScroll(ScrollEventArgs se)
        {
            // Pending messages are processed so the repaint shows during the scroll.
            Invalidate();
            Application.DoEvents();
        }
    }
}
