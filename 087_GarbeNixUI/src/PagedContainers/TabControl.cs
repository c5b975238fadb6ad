using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    /// A custom tab control built on <see cref="TabControlCore{T}"/>.
    /// </summary>
    public class TabControl : TabControlCore<TabPage>
    {
    }
}
