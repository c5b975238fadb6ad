/*
 * A group of key bindings attached to one action key. Bindings can be checked, added or removed,
 * and the set records whether its action is global.
 */
using System.Collections.Generic;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IHotkeySet
    {
        bool AssociatedActionIsGlobal { get; }
        string AssociatedActionKey { get; }
        IEnumerable<IHotkeyBinding> KeyBindings { get; }
        void AddBinding(IHotkeyBinding binding);
        bool HasKeyBinding(IHotkeyBinding binding);
        void RemoveBinding(IHotkeyBinding binding);
    }
}
