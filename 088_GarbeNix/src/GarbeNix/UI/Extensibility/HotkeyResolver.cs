/*
 * Turns key-down and key-up events into hotkey actions, including multi-key chords. The first
 * KeyDown asks the store for hotkeys in the active feature that start with that key and modifier
 * combination. Each later KeyDown narrows that candidate list as keys accumulate. An action fires
 * once a single candidate fully matches, or on KeyUp when all modifiers are released and some
 * candidate fully matches. Both methods return true while a chord is pending or when an action
 * fired.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;

using GarbeNix.UI.Extensibility.Interfaces;
using GarbeNix.UI.Extensibility.Reporting;

namespace GarbeNix.UI.Extensibility
{
    internal class HotkeyResolver : IHotkeyResolver
    {
        private readonly IHotkeyStore _hotkeyStore;
        private readonly Func<Guid> _currentlyActiveFeature;
        private readonly List<Key> _currentChordKeys = new List<Key>();
        private readonly List<IFeatureHotkey> _currentTargets = new List<IFeatureHotkey>();

        private ModifierKeys _currentTargetModifier;

        public HotkeyResolver(IHotkeyStore hotkeyStore, Func<Guid> currentlyActiveFeature)
        {
            if (hotkeyStore == null) { throw new ArgumentNullException("hotkeyStore"); }
            if (currentlyActiveFeature == null) { throw new ArgumentNullException("currentlyActiveFeature"); }
            _hotkeyStore = hotkeyStore;
            _currentlyActiveFeature = currentlyActiveFeature;
        }

        public void ResetState()
        {
            _currentTargetModifier = ModifierKeys.None;
            _currentChordKeys.Clear();
            _currentTargets.Clear();
        }

        /// <summary>
        /// A non-empty candidate list is the only marker that a chord is in progress, so clearing
        /// it in ResetState ends the chord.
        /// </summary>
        private bool EvaluatingChord { get { return _currentTargets.Count > 0; } }

        private void RaiseHotkeyAction(IFeatureHotkey hotkey)
        {
            var action = hotkey.AssociatedAction;
            if (action != null)
            {
                action.Execute();
                UsageReportManager.RegisterFeatureAction(hotkey.FeatureUniqueId, action.ActionKey);
            }
            // State is cleared even when the hotkey has no action, so the next key starts a fresh
            // chord.
            ResetState();
        }

        public bool KeyDown(Key key, ModifierKeys modifiers)
        {
            if (!EvaluatingChord)
            {
                _currentTargets.AddRange(_hotkeyStore.FindStartingMatches(_currentlyActiveFeature(), modifiers, key));
                if (_currentTargets.Count == 0) { return false; }
                // The modifiers held for later keys are ignored, because the whole chord is
                // compared against the modifiers held at its first key.
                _currentTargetModifier = modifiers;
            }

            _currentChordKeys.Add(key);

            // Walking backwards lets RemoveAt drop candidates without skipping the element that
            // follows.
            for (var i = _currentTargets.Count - 1; i >= 0; i--)
            {
                var result = _currentTargets[i].KeyBindings.Any(x => x.IsPartialMatchFor(_currentTargetModifier, _currentChordKeys));
                if (!result)
                {
                    _currentTargets.RemoveAt(i);
                }
            }

            switch (_currentTargets.Count)
            {
                case 0:
                    ResetState();
                    break;

                // With several candidates left nothing fires yet. For example, with hotkeys Ctrl+K
                // and Ctrl+K,Ctrl+D, pressing Ctrl+K keeps both, and the choice waits for the next
                // key or for KeyUp.
                case 1:
                    var hotkey = _currentTargets[0];

                    var anyFullMatches = hotkey.KeyBindings.Any(x => x.IsMatchFor(_currentTargetModifier, _currentChordKeys));

                    if (anyFullMatches)
                    {
                        RaiseHotkeyAction(hotkey);
                        return true;
                    }
                    break;
            }

            return EvaluatingChord;
        }

        public bool KeyUp(Key key, ModifierKeys modifierKeys)
        {
            // Releasing every modifier ends the chord, and the first remaining full match wins, in
            // the order the store returned it.
            if (EvaluatingChord && modifierKeys == ModifierKeys.None)
            {
                var finalHit = _currentTargets.FirstOrDefault(x => x.KeyBindings.Any(y => y.IsMatchFor(_currentTargetModifier, _currentChordKeys)));

                if (finalHit != null)
                {
                    RaiseHotkeyAction(finalHit);

                    return true;
                }
            }

            return EvaluatingChord;
        }

        public IHotkeyStore Store { get { return _hotkeyStore; } }
    }
}
