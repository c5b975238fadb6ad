/*
 * Holds the key bindings a feature registers for one user action, identified by an action key
 * string and the feature's Guid, and saves them to and loads them from a "Hotkey" XML element. An
 * item is either copied from an existing IHotkeySet or created empty and filled by FromXElement;
 * IsValid records whether that produced a non-blank action key. AssociateWith later attaches the
 * live IUserAction and takes its global flag.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using System.Windows.Input;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    internal class HotkeyStoreItem : IFeatureHotkey, IHotkeySet, IXElementSerializable
    {
        private readonly List<IHotkeyBinding> _bindings;

        public HotkeyStoreItem()
        {
            _bindings = new List<IHotkeyBinding>();
        }

        /// <summary>
        /// Copies the bindings into a new list, so later adds and removals here do not touch the
        /// source set; the binding objects themselves are shared.
        /// </summary>
        public HotkeyStoreItem(IHotkeySet hotKey, Guid featureUniqueId)
        {
            if (hotKey == null) { throw new ArgumentNullException("hotKey"); }

            _bindings = new List<IHotkeyBinding>(hotKey.KeyBindings);
            AssociatedActionKey = hotKey.AssociatedActionKey;
            AssociatedActionIsGlobal = hotKey.AssociatedActionIsGlobal;
            FeatureUniqueId = featureUniqueId;
            IsValid = !string.IsNullOrWhiteSpace(AssociatedActionKey);
        }

        internal void AssociateWith(IUserAction action)
        {
            AssociatedAction = action;
            AssociatedActionIsGlobal = action.IsGlobal;
        }

        /// <summary>
        /// A binding matches when its modifiers are equal and its first chord key is the given key;
        /// an empty chord yields default(Key), which is Key.None.
        /// </summary>
        public bool HasBindingThatStartsWith(ModifierKeys modifiers, Key key)
        {
            return _bindings.Any(x => x.ModifierKey == modifiers && x.ChordKeys.FirstOrDefault() == key);
        }
        
        public IEnumerable<IHotkeyBinding> KeyBindings
        {
            get { return _bindings; }
        }

        public string AssociatedActionKey { get; private set; }

        public bool AssociatedActionIsGlobal { get; private set; }

        public void AddBinding(IHotkeyBinding binding)
        {
            _bindings.Add(binding);
        }

        /// <summary>
        /// Matches by value, on modifiers and the full chord sequence, and removes every equal
        /// entry rather than only the same instance.
        /// </summary>
        public void RemoveBinding(IHotkeyBinding binding)
        {
            _bindings.RemoveAll(existing => existing.ModifierKey == binding.ModifierKey && existing.ChordKeys.SequenceEqual(binding.ChordKeys));
        }

        public bool HasKeyBinding(IHotkeyBinding binding)
        {
            return _bindings.Any(existing => existing.ChordKeys.SequenceEqual(binding.ChordKeys) && existing.ModifierKey == binding.ModifierKey);
        }

        public Guid FeatureUniqueId { get; private set; }

        public IUserAction AssociatedAction { get; private set; }

        /// <summary>
        /// The copy recomputes IsValid from the action key and carries over the global flag and the
        /// associated action.
        /// </summary>
        public IFeatureHotkey Clone()
        {
            return new HotkeyStoreItem(this, FeatureUniqueId)
                       {
                           AssociatedAction = AssociatedAction,
                       };
        }

        internal bool IsValid { get; private set; }

        public XElement ToXElement()
        {
            // Only the Guid, the action key and the bindings are written; the global flag is not,
            // and it is set again only by AssociateWith.
            var element = new XElement(
                "Hotkey",
                XAttributeProducers.ToXAttribute(FeatureUniqueId, "featureUniqueId"),
                XAttributeProducers.ToXAttribute(AssociatedActionKey, "associatedActionKey"));

            _bindings.Each(x => element.Add(x.ToXElement()));
            return element;
        }

        public void FromXElement(XElement element)
        {
            if (element == null) { throw new ArgumentNullException("element"); }

            // The && short-circuits, so a bad Guid leaves the action key unread;
            // AssociatedActionKeyParser also treats a blank key as a failure.
            var valid = element.ParseChildAttribute("featureUniqueId", XAttributeParsers.Guid(x => FeatureUniqueId = x))
                        && element.ParseChildAttribute("associatedActionKey", AssociatedActionKeyParser);

            if (valid)
            {
                // Every child element is read as a HotkeyBinding and kept only if it reports
                // itself valid; kept bindings are appended to the existing list, which is not
                // cleared first.
                element.Elements().Select(x =>
                                              {
                                                  var newItem = new HotkeyBinding();
                                                  newItem.FromXElement(x);
                                                  return newItem;
                                              }).Where(x => x.IsValid).Each(x => _bindings.Add(x));
            }

            IsValid = valid;
        }

        private bool AssociatedActionKeyParser(string value)
        {
            if (!string.IsNullOrWhiteSpace(value))
            {
                AssociatedActionKey = value;
                return true;
            }

            return false;
        }
    }
}
