namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a basic interface for a status bar text area.
    /// </summary>
    public interface IStatusBarLabel
    {
        /// <summary>
        /// Identifies the label within the status bar.
        /// </summary>
        string Key { get; }
    }
}
