using System;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Represents an action that can be executed, intended to be accessible by the user in multiple ways. This polymorphic action interface is typically bound to a hotkey
    /// and can be accessed via the menu, an interactive window, or another such display.
    /// </summary>
    public interface IUserAction
    {
        /// <summary>
        /// Key that hotkey sets use to refer to this action.
        /// </summary>
        string ActionKey { get; }
        string CategoryName { get; set; }
        IHotkeySet DefaultHotkey { get; }
        string Description { get; }
        Action Execute { get; }
        /// <summary>
        /// Gets a value indicating whether the action is global or is located within a specific feature. If the action
        /// is global it will be applicable in any context, though the actual referred action may behave differently.
        /// </summary>
        /// <value><c>true</c> if the action is global; otherwise, <c>false</c>.</value>
        bool IsGlobal { get; }
        /// <summary>
        /// Display name of the action.
        /// </summary>
        string Name { get; }
    }
}
