/*
 * Holds one user action's keyboard shortcuts as a list of bindings, each a modifier set plus an
 * ordered chord of keys, tied to an action key and a feature id. Instances come from copying
 * another hotkey set, from XML through FromXElement, or are filled by AddBinding. ToXElement
 * writes the same attribute names FromXElement reads. IsValid is set from the action key in the
 * copying constructor and from parse success in FromXElement. AssociateWith later links the live
 * action object.
 */
namespace ActivityLogs
{
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;
    using GarbeNix.UI.Extensibility;
    using GarbeNix.UI.Extensibility.Interfaces;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Input;
    using System.Xml.Linq;

    internal class HotkeyFeature : IFeatureHotkey
    {
        private readonly List<IHotkeyBinding> _keyBindings;

        private IUserAction _associatedAction;

        private string _keys;

        /// <summary>
        /// Leaves the action key null, the id empty and IsValid false until FromXElement fills
        /// them.
        /// </summary>
        public HotkeyFeature()
        {
            _keyBindings = new List<IHotkeyBinding>();
        }

        public HotkeyFeature(IHotkeySet hotKey, Guid featureUniqueId)
        {
            if (hotKey == null)
            {
                throw new ArgumentNullException("hotKey");
            }

            // A new list is built from the source's bindings, so adding or removing bindings here
            // does not change the source's list, though the binding objects themselves are shared.
            _keyBindings = new List<IHotkeyBinding>(hotKey.KeyBindings);
            AssociatedActionKey = hotKey.AssociatedActionKey;
            AssociatedActionIsGlobal = hotKey.AssociatedActionIsGlobal;
            FeatureUniqueId = featureUniqueId;
            // Validity rests only on a non-blank action key; for example a key of "   " gives
            // false whatever bindings exist.
            IsValid = !string.IsNullOrWhiteSpace(AssociatedActionKey);
        }

        public IUserAction AssociatedAction
        {
            get
            {
                return _associatedAction;
            }

            private set
            {
                _associatedAction = value;
            }
        }

        public bool AssociatedActionIsGlobal { get; private set; }

        public string AssociatedActionKey
        {
            get
            {
                return _keys;
            }

            private set
            {
                _keys = value;
            }
        }

        public Guid FeatureUniqueId { get; private set; }

        public IEnumerable<IHotkeyBinding> KeyBindings
        {
            get
            {
                return _keyBindings;
            }
        }

        internal bool IsValid { get; private set; }

        public void AddBinding(IHotkeyBinding binding)
        {
            _keyBindings.Add(binding);
        }

        public IFeatureHotkey Clone()
        {
            // The copying constructor does not take the live action, so it is set separately; the
            // new instance's IsValid is recomputed from the action key.
            var result = new HotkeyFeature(this, FeatureUniqueId);
            result.AssociatedAction = AssociatedAction;
            return result;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The && short-circuits, so if the featureUniqueId attribute fails to parse,
            // associatedActionKey is never parsed.
            var success = element.ParseChildAttribute(
                "featureUniqueId",
                XAttributeParsers.Guid(x => FeatureUniqueId = x)) &&
                element.ParseChildAttribute(
                "associatedActionKey",
                AssociatedActionKeyParser);

            if (success)
            {
                // Each child element becomes a HotkeyBinding, and only valid ones are kept; they
                // are appended to the existing list, so a second call adds to the bindings rather
                // than replacing them.
                element.Elements()
                    .Select(x =>
                        {
                            var binding = new HotkeyBinding();
                            binding.FromXElement(x);
                            return binding;
                        }).Where(x => x.IsValid)
                    .Each(x => _keyBindings.Add(x));
            }

            // Reflects only the two attributes; a hotkey whose children all fail to parse is still
            // valid with no bindings.
            IsValid = success;
        }

        public bool HasBindingThatStartsWith(ModifierKeys modifiers, Key key)
        {
            // Compares only the modifiers and the first chord key; on an empty chord
            // FirstOrDefault yields Key.None, so such a binding matches a query for Key.None.
            return _keyBindings.Any(x => x.ModifierKey == modifiers && x.ChordKeys.FirstOrDefault() == key);
        }

        public bool HasKeyBinding(IHotkeyBinding binding)
        {
            // Two bindings are equal when their modifiers match and their chords hold the same
            // keys in the same order.
            return _keyBindings.Any(existing => existing.ChordKeys.SequenceEqual(binding.ChordKeys) &&
                existing.ModifierKey == binding.ModifierKey);
        }

        public void RemoveBinding(IHotkeyBinding binding)
        {
            // Uses the same equality as HasKeyBinding and removes every matching duplicate, not
            // just the first.
            _keyBindings.RemoveAll(
                existing => existing.ModifierKey == binding.ModifierKey &&
                    existing.ChordKeys.SequenceEqual(binding.ChordKeys));
        }

        public XElement ToXElement()
        {
            var result = new XElement(
                "Hotkey",
                this.FeatureUniqueId.ToXAttribute("featureUniqueId"),
                this.AssociatedActionKey.ToXAttribute("associatedActionKey"));

            _keyBindings.Each(x => result.Add(x.ToXElement()));
            return result;
        }

        internal void AssociateWith(IUserAction action)
        {
            AssociatedAction = action;
            // Overwrites the global flag copied from the hotkey set with the action's own value.
            AssociatedActionIsGlobal = action.IsGlobal;
        }

        private bool AssociatedActionKeyParser(string value)
        {
            // A blank value returns false and leaves the current action key unchanged.
            if (!string.IsNullOrWhiteSpace(value))
            {
                AssociatedActionKey = value;
                return true;
            }

            return false;
        }
    }
}
