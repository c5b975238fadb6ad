namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides an item of a ribbon drop-down button.
    /// </summary>
    public interface IRibbonDropDownItem : IRibbonImageItem
    {
    }
}
