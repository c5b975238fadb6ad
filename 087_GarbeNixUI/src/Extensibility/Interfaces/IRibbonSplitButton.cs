namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a split button interface for ribbon pages, combining a simple button with a drop-down menu button.
    /// </summary>
    public interface IRibbonSplitButton : IRibbonDropDownButton
    {
        /// <summary>
        /// Runs when the main part of the button is pressed rather than the drop-down.
        /// </summary>
        IUserAction PressedAction { get; }
    }
}
