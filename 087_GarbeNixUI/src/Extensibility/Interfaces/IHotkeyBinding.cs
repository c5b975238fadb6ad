/*
 * A single keyboard shortcut: one modifier set plus a sequence of chord keys. The match methods
 * compare it with the keys pressed so far, either fully or as a prefix.
 */
using System.Collections.Generic;
using System.Windows.Input;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Provides a means of communicating a keyboard shortcut.
    /// </summary>
    public interface IHotkeyBinding : IXElementSerializable
    {
        IEnumerable<Key> ChordKeys { get; }
        string DisplayText { get; }
        bool IsValid { get; }
        ModifierKeys ModifierKey { get; }
        bool IsMatchFor(ModifierKeys modifiers, ICollection<Key> currentChordKeys);
        bool IsPartialMatchFor(ModifierKeys modifiers, ICollection<Key> currentChordKeys);
    }
}
