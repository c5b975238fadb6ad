using System;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides an interface for a toggle button, which has two states that are set manually (not by actions).
    /// </summary>
    public interface IRibbonToggleButton : IRibbonImageItem
    {
        bool Pressed { get; set; }
        /// <summary>
        /// Called with the new pressed state.
        /// </summary>
        Action<bool> StateChangeAction { get; }
        string ToolTipText { get; }
    }
}
