/*
 * Sets up a double-buffered, white, single-selection list box of ActivityState items, drawn in
 * 9-point Segoe UI by ActivityListBoxRenderer.
 */
using System.Windows.Forms;
using GarbeNix.UI.Lists;
using System.Drawing;
using GarbeNix.Common;
using GarbeNix.UI.Controls;

namespace GarbeNix.UI.Activities
{
    internal class ActivityListBox : GenericSizableListBox<ActivityState>
    {
        public ActivityListBox()
        {
            this.DoubleBuffered = true;
            this.BackColor = Color.White;
            this.Font = new System.Drawing.Font("Segoe UI", 9.0f);

            this.AllowMultiSelect = false;
            this.Renderer = new ActivityListBoxRenderer();
        }
    }
}
