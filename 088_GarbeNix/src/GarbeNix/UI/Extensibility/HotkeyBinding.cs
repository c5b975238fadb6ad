namespace GarbeNix.UI.Extensibility {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Input;
    using System.Xml.Linq;
    using ActivityLogs;
    using Common.Helper;
    using Common.Serialization;
    using Interfaces;

    /// <summary>
    /// Main implementation of a hotkey binding used by the hotkey store.
    /// </summary>
    /// <threadsafety>All public static methods in this type are safe for mulit-threaded operations.</threadsafety>
    public class HotkeyBinding : IHotkeyBinding, IXElementSerializable {
        #region Private Fields

        /// <summary>
        /// Stays null when the parameterless constructor is used and FromXElement has not yet
        /// parsed a valid chord, so ChordKeys, the match methods and ToXElement all assume a
        /// successful parse or a constructor with keys.
        /// </summary>
        List<Key> _chordKeyList;
        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="HotkeyBinding" /> class.
        /// </summary>
        public HotkeyBinding() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="HotkeyBinding" /> class.
        /// </summary>
        /// <param name="modifierKey">The modifier key.</param>
        /// <param name="chordKeys">The chord key or keys.</param>
        public HotkeyBinding(ModifierKeys modifierKey, params Key[] chordKeys) : this(modifierKey, (IEnumerable<Key>)chordKeys) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="HotkeyBinding" /> class.
        /// </summary>
        /// <param name="modifierKey">The modifier key.</param>
        /// <param name="chordKeys">The chord key or keys.</param>
        public HotkeyBinding(ModifierKeys modifierKey, IEnumerable<Key> chordKeys) {
            // The keys are copied into a new list, so later changes to the caller's collection do
            // not affect this binding.
            _chordKeyList = new List<Key>(chordKeys);
            ModifierKey = modifierKey;
            // Bindings built in code are always marked valid; only XML parsing can produce an
            // invalid binding.
            IsValid = true;
        }

        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// Gets an immutable collection of keys that will create the chord.
        /// </summary>
        public IEnumerable<Key> ChordKeys { get { return _chordKeyList; } }

        /// <summary>
        /// Gets a localizable presentation of the hotkey operation.
        /// </summary>
        public string DisplayText {
            get {
                var text = new System.Text.StringBuilder();
                // Modifiers are always written in the order Control, Alt, Shift, whatever the
                // order of the flags; for example Control|Shift with keys K and D gives the
                // Control text, then the Shift text, then "K, D".
                if(ModifierKey.HasFlag(ModifierKeys.Control)) {
                    text.Append(ActivityMessages.HotkeyBinding_Control);
                }
                if(ModifierKey.HasFlag(ModifierKeys.Alt)) {
                    text.Append(ActivityMessages.HotkeyBinding_Alt);
                }
                if(ModifierKey.HasFlag(ModifierKeys.Shift)) {
                    text.Append(ActivityMessages.HotkeyBinding_Shift);
                }

                var isFirst = true;
                foreach (var key in ChordKeys) {
                    if(isFirst) {
                        isFirst = false;
                    } else {
                        text.Append(", ");
                    }
                    text.Append(key.ToString());
                }
                return text.ToString();
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        public bool IsValid { get; private set; }

        /// <summary>
        /// Gets the modifier key.
        /// </summary>
        public ModifierKeys ModifierKey { get; private set; }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Parses the specified element and populates the feature with all of the values contained within.
        /// </summary>
        /// <param name="element">The element.</param>
        [Localizable(false)]
        public void FromXElement(XElement element) {
            // The && means chord keys are parsed only if the modifier parses. If parsing fails,
            // any value already assigned stays as it was and the binding is only marked invalid.
            IsValid = element.ParseChildAttribute("modifierKey", XAttributeParsers.Enumeration<ModifierKeys>(x => ModifierKey = x)) &&
                      element.ParseChildAttribute("chordKeys", ChordKeysParser);
        }

        /// <summary>
        /// Determines whether the specified modifiers is a match for this hotkey binding.
        /// </summary>
        /// <param name="modifiers">The held modifier or modifiers.</param>
        /// <param name="currentChordKeys">The current chord keys.</param>
        /// <returns>
        /// <c>true</c> if then sequence of currentChordKeys and <see cref="ChordKeys"/> are equal and the modifiers match.
        /// </returns>
        public bool IsMatchFor(ModifierKeys modifiers, ICollection<Key> currentChordKeys) {
            if(currentChordKeys == null) {
                throw new ArgumentNullException(nameof(currentChordKeys));
            }
            // The modifiers must be exactly equal, not merely contain this binding's flags, so
            // Ctrl+Shift does not match a Ctrl binding. The key order must also match.
            return (ModifierKey == modifiers && currentChordKeys.Count == _chordKeyList.Count && _chordKeyList.SequenceEqual(currentChordKeys));
        }

        /// <summary>
        /// Determines whether this provided chord keys are a partial match to this hotkeybinding.
        /// </summary>
        /// <param name="modifiers">The held modifier or modifiers.</param>
        /// <param name="currentChordKeys">The current chord keys.</param>
        /// <returns>
        /// <c>true</c> if then sequence of currentChordKeys matches the ChordKeys up to the specified ChordKeys count.
        /// </returns>
        public bool IsPartialMatchFor(ModifierKeys modifiers, ICollection<Key> currentChordKeys) {
            if(currentChordKeys == null) {
                throw new ArgumentNullException(nameof(currentChordKeys));
            }
            // An empty current chord counts as a partial match whenever the modifiers are equal,
            // since Take(0) equals an empty sequence. A full match is also a partial match.
            return (ModifierKey == modifiers && currentChordKeys.Count <= _chordKeyList.Count && _chordKeyList.Take(currentChordKeys.Count).SequenceEqual(currentChordKeys));
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString() { return DisplayText; }

        /// <summary>
        /// Produces a serialization-ready implementation of the implementing type into an <see cref="XElement" />.
        /// </summary>
        /// <returns>
        /// <see cref="XElement" />
        /// </returns>
        [Localizable(false)]
        public XElement ToXElement() {
            // Aggregate with no seed throws on an empty chord list, so only bindings with at least
            // one key can be serialized. For example, keys K and D are written as "K|D".
            return new XElement("Binding",
                                ModifierKey.ToXAttribute("modifierKey"),
                                ChordKeys.Select(key => key.ToString()).Aggregate((left, right) => left + "|" + right).ToXAttribute("chordKeys"));
        }

        #endregion Public Methods

        /// <summary>
        /// Parses the chord keys and stores the resulting list if successful.
        /// </summary>
        private bool ChordKeysParser(string value) {
            if(string.IsNullOrWhiteSpace(value)) {
                return false;
            }

            var tempList = new List<Key>();
            // Each token must be a Key name or number that Enum.TryParse accepts. Matching is
            // case-sensitive, so "k" fails. An empty token such as the one in "K||D" rejects the
            // whole value.
            foreach (var key in value.Split('|')) {
                Key result;
                if(Enum.TryParse(key, out result)) {
                    tempList.Add(result);
                } else {
                    return false; // short circuit, not valid
                }
            }
            // The field is replaced only after every token has parsed, so a failed parse leaves
            // the previous chord unchanged.
            _chordKeyList = tempList;
            return true;
        }
    }
}
