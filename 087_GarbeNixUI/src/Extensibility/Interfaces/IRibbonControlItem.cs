namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides common parameters for all ribbon controls.
    /// </summary>
    public interface IRibbonControlItem : IRibbonItem
    {
        bool Enabled { get; set; }
        /// <summary>
        /// Order of the item within its group.
        /// </summary>
        int Order { get; }
    }
}
