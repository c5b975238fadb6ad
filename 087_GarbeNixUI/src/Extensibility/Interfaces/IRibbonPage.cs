namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides an organized sectioning of ribbon items.
    /// </summary>
    public interface IRibbonPage : IRibbonItem
    {
        /// <summary>
        /// Groups of this page, looked up by key.
        /// </summary>
        IRibbonItemCollection<IRibbonPageGroup> Groups { get; }
    }
}
