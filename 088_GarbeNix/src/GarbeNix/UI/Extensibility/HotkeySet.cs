/*
 * Holds an action key, a global flag and its own list of hotkey bindings. Bindings count as equal
 * when their modifier and ordered chord keys match, which HasKeyBinding and RemoveBinding both
 * use; AddBinding does not check for duplicates.
 */
using System.Collections.Generic;
using System.Linq;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    /// <summary>
    ///     A set of hotkey bindings to be resolved for an associated action (by ID).
    /// </summary>
    public class HotkeySet : IHotkeySet
    {
        public HotkeySet(string associatedActionKey, bool associatedActionIsGlobal, IEnumerable<IHotkeyBinding> keyBindings)
        {
            AssociatedActionIsGlobal = associatedActionIsGlobal;

            // A null or empty key throws, though the global flag is already set by then.
            if (string.IsNullOrEmpty(associatedActionKey))
            {
                throw new System.ArgumentNullException("associatedActionKey");
            }

            AssociatedActionKey = associatedActionKey;
            // Copying means later changes to the caller's sequence don't reach this set.
            _bindings = new List<IHotkeyBinding>(keyBindings);
        }

        public bool AssociatedActionIsGlobal { get; private set; }

        public string AssociatedActionKey
        {
            get { return _associatedActionKey; }
            private set { _associatedActionKey = value; }
        }

        public IEnumerable<IHotkeyBinding> KeyBindings
        {
            get { return _bindings; }
        }

        public void AddBinding(IHotkeyBinding binding)
        {
            _bindings.Add(binding);
        }

        public bool HasKeyBinding(IHotkeyBinding binding)
        {
            // Key order matters: chord A then B doesn't match B then A.
            return _bindings.Any(existing => existing.ChordKeys.SequenceEqual(binding.ChordKeys) && existing.ModifierKey == binding.ModifierKey);
        }

        public void RemoveBinding(IHotkeyBinding binding)
        {
            // Removes every equal binding, including duplicates added through AddBinding.
            _bindings.RemoveAll(existing => existing.ModifierKey == binding.ModifierKey && existing.ChordKeys.SequenceEqual(binding.ChordKeys));
        }

        #region Fields

        private readonly List<IHotkeyBinding> _bindings;
        private string _associatedActionKey;

        #endregion
    }
}
