using System.Drawing;

namespace GarbeNix.UI.Lists
{
    /// <summary>
    /// Single-select list whose rows are indented by their level; drawn by IndentedListBoxRenderer.
    /// </summary>
    public class IndentedListBox : GenericSizableListBox<IIndentedItem>
    {
        public IndentedListBox()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
            Font = new Font("Segoe UI", 9F);
            AllowMultiSelect = false;
            Renderer = new IndentedListBoxRenderer();
        }
    }
}
