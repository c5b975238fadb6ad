using System.Windows.Forms;

namespace GarbeNix.UI.Lists
{
    /// <summary>
    /// Names of the draw states a generic sizable list box sets on its items.
    /// </summary>
    public static class GenericSizableListBoxDrawItemState
    {
        public const DrawItemState IsSelected = DrawItemState.Selected;
        public const DrawItemState IsHovered = DrawItemState.HotLight;
    }
}
