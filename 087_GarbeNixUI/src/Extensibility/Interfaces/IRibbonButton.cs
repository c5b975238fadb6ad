namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a simple button interface for ribbon pages.
    /// </summary>
    public interface IRibbonButton : IRibbonImageItem
    {
        /// <summary>
        /// The action run when the button is pressed.
        /// </summary>
        IUserAction PressedAction { get; }
    }
}
