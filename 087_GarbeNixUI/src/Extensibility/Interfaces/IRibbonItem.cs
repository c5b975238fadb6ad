namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Application ribbon element interface.
    /// </summary>
    public interface IRibbonItem
    {
        /// <summary>
        /// The key identifies the item within its collection.
        /// </summary>
        string Key { get; }
        string Title { get; }
    }
}
