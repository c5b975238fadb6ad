namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a label interface for ribbon pages.
    /// </summary>
    public interface IRibbonLabel : IRibbonControlItem
    {
        /// <summary>
        /// DefaultText is shown when Text is not set.
        /// </summary>
        string DefaultText { get; set; }
        string Text { get; set; }
    }
}
