using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using GarbeNix.UI.Extensibility.Interfaces;
using GarbeNix.UI.Extensibility.Reporting;

namespace ActivityLogs
{
    /// <summary>
    ///     Orchestrates hotkey resolution state.  This will determine if a hotkey is being typed on the keyboard, and set
    ///     the associated action to raise<br />
    ///     <br />
    ///     Fed by a <see cref="IHotkeyStore" />.
    /// </summary>
    internal class HotkeyResolver : IHotkeyResolver
    {
        /// <summary>
        /// Both dependencies are checked up front so the key handlers never meet a null store or
        /// feature lookup mid-sequence.
        /// </summary>
        public HotkeyResolver(IHotkeyStore hotkeyStore, Func<Guid> currentlyActiveFeature)
        {
            if (hotkeyStore == null)
            {
                throw new ArgumentNullException("hotkeyStore");
            }

            if (currentlyActiveFeature == null)
            {
                throw new ArgumentNullException("currentlyActiveFeature");
            }

            _store = hotkeyStore;
            _currentlyActiveFeature = currentlyActiveFeature;
        }

        public IHotkeyStore Store
        {
            get { return _store; }
        }

        /// <summary>
        /// Any remaining candidate means a sequence is in progress and the starting modifier is
        /// locked.
        /// </summary>
        private bool EvaluatingChord
        {
            get { return _potentialMatchingSets.Count > 0; }
        }

        #region HotkeyResolverState Members

        public bool KeyDown(Key key, ModifierKeys modifiers)
        {
            if (!EvaluatingChord)
            {
                // The key just typed indicates a start of an evaluation for chords

                _potentialMatchingSets.AddRange(_store.FindStartingMatches(_currentlyActiveFeature(), modifiers, key));

                if (_potentialMatchingSets.Count == 0)
                {
                    // We didn't match any starting keys, so this cannot be a parseable event.
                    return false;
                }
                // Need to lock the target modifier used until this match is resolved or abandoned.  Otherwise, the user could midway
                // and begin or end pressing the modifier key, which would then break the evaluation chain as the modifier would
                // no longer be the same.
                _currentTargetModifier = modifiers;
            }

            // Else, we are currently evaluating for multiple available chord links already
            // evaluate current set now, strip out previous potential sets (that do not contain the evaluating key),
            // Evaluate active partial-sets for final matches.

            _pressedKeys.Add(key);

            for (var i = _potentialMatchingSets.Count - 1; i >= 0; i--)
            {
                // Walk backwards so RemoveAt does not shift the indexes still to be visited; a set
                // stays only if some binding could still complete with the locked modifier and the
                // keys pressed so far.
                if (!_potentialMatchingSets[i].KeyBindings.Any(x => x.IsPartialMatchFor(_currentTargetModifier, _pressedKeys)))
                {
                    // Doesn't qualify as a complete match, nor will it match more keys.  Strip from resolver list.
                    _potentialMatchingSets.RemoveAt(i);
                }
            }

            // With two or more survivors nothing fires on key down, because one set may be a
            // prefix of another; KeyUp settles those once the modifier is released.
            switch (_potentialMatchingSets.Count)
            {
                case 0:
                {
                    // User messed up a chord match (pressed an incorrect key) so abandon eval.
                    ResetState();
                    break;
                }
                case 1:
                {
                    // Eval final and return true
                    var finalCandidate = _potentialMatchingSets[0];
                    // A single surviving set may still be partial, such as two keys typed of a
                    // three-key chord; then evaluation continues and the method returns true.
                    if (finalCandidate.KeyBindings.Any(x => x.IsMatchFor(_currentTargetModifier, _pressedKeys)))
                    {
                        RaiseHotkeyAction(finalCandidate);
                        return true;
                    }

                    break;
                }
            }

            // If we are no longer evaluating a chord (either no match or complete match), return false so the owner doesn't leak and
            // leave us in an invalid state.
            return EvaluatingChord;
        }

        /// <summary>
        /// Returns true while a sequence is still being evaluated, so the caller keeps feeding keys
        /// and treats them as handled.
        /// </summary>
        public bool KeyUp(Key key, ModifierKeys modifierKeys)
        {
            // Put this here since modifier is required for matches, and keyup of just a modifier doesn't count.
            if (EvaluatingChord && modifierKeys == ModifierKeys.None)
            {
                // The last key was hit - no need to evaluate further as keydown checks for completed and invalidated sets.
                // Just grab one of the good evals.
                var finalmatch = _potentialMatchingSets.FirstOrDefault(hotkey => hotkey.KeyBindings.Any(x => x.IsMatchFor(_currentTargetModifier, _pressedKeys)));

                if (finalmatch != null)
                {
                    RaiseHotkeyAction(finalmatch);
                    return true;
                }
            }

            return EvaluatingChord;
        }

        /// <summary>
        /// Clears the locked modifier, typed keys and candidates; safe to call when nothing is
        /// being evaluated.
        /// </summary>
        public void ResetState()
        {
            _currentTargetModifier = ModifierKeys.None;
            _pressedKeys.Clear();
            _potentialMatchingSets.Clear();
        }

        #endregion

        /// <summary>
        /// State is reset even when no action is attached, so the next key starts a fresh sequence;
        /// usage is recorded only after the action runs.
        /// </summary>
        private void RaiseHotkeyAction(IFeatureHotkey hotkey)
        {
            var action = hotkey.AssociatedAction;
            if (action != null)
            {
                action.Execute();
                UsageReportManager.RegisterFeatureAction(hotkey.FeatureUniqueId, action.ActionKey);
            }

            ResetState();
        }

        #region Fields

        private readonly Func<Guid> _currentlyActiveFeature;
        private readonly IHotkeyStore _store;
        private ModifierKeys _currentTargetModifier;
        private readonly List<Key> _pressedKeys = new List<Key>();
        private readonly List<IFeatureHotkey> _potentialMatchingSets = new List<IFeatureHotkey>();

        #endregion
    }
}
