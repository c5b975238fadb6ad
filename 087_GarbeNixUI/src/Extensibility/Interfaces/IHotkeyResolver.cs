/*
 * Takes key-down and key-up events with modifiers, returns a bool, and can reset its state.
 */
using System.Windows.Input;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IHotkeyResolver
    {
        IHotkeyStore Store { get; }
        bool KeyDown(Key key, ModifierKeys modifiers);
        bool KeyUp(Key key, ModifierKeys modifiers);
        void ResetState();
    }
}
