/*
 * Holds hotkeys grouped by feature, plus a list of those whose associated action is global, and
 * answers prefix lookups for the resolver. Saved hotkeys enter through FromXElement, defaults
 * through RegisterFeatures and user edits through ApplyChanges. The last two then link each stored
 * hotkey to the feature action with the same key. The per-feature dictionary is the primary
 * record, since enumeration and serialization read only it, and every global-list entry also sits
 * in some feature's list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using System.Xml.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Extensibility.Interfaces;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Extensibility
{
    internal class HotkeyStore : IXElementSerializable, IHotkeyStore
    {
        private readonly List<LoadWarning> _loadWarnings = new List<LoadWarning>();

        private readonly Dictionary<Guid, List<HotkeyStoreItem>> _hotKeysByFeature =
            new Dictionary<Guid, List<HotkeyStoreItem>>();

        private readonly List<HotkeyStoreItem> _globalHotKeys = new List<HotkeyStoreItem>();

        /// <summary>
        /// Malformed XML and IO failures do not propagate, and each becomes an entry in
        /// LoadWarnings.
        /// </summary>
        public void Load(string fileName)
        {
            try
            {
                this.LoadContentFrom(fileName);
            }
            catch (System.Xml.XmlException)
            {
                _loadWarnings.Add(new HotkeysFileLoadWarning(fileName));
            }
            catch (System.IO.IOException)
            {
                _loadWarnings.Add(new LockedFileLoadWarning(StringsExtended.HotkeyStore_ContentDescription, fileName));
            }
        }

        public IEnumerable<LoadWarning> LoadWarnings { get { return _loadWarnings; } }

        /// <summary>
        /// Defaults go through the deduplicating Add, so if the feature already stores a hotkey for
        /// an action key, for example one read earlier by FromXElement, the default for that key is
        /// skipped.
        /// </summary>
        public void RegisterFeatures(IEnumerable<IFeature> features)
        {
            var featureList = features.ToList();

            featureList.Each(feature => feature.GetDefaultHotkeys().Each(hotkey => Add(hotkey, feature.UniqueId)));
            AssociateFeatureActions(featureList);
        }

        /// <summary>
        /// Global hotkeys come first, then the active feature's own, and each action key is yielded
        /// at most once, so a global entry shadows a feature entry for the same action. Because
        /// this is a lazy iterator with a per-element filter, a key is recorded right after its
        /// item is taken, and later duplicates in either list are skipped.
        /// </summary>
        public IEnumerable<IFeatureHotkey> FindStartingMatches(Guid featureUniqueId, ModifierKeys modifiers, Key key)
        {
            var returnedActions = new HashSet<string>();

            // return all keystrokes that are "global" in scope
            foreach (var featureHotkey in _globalHotKeys
                                            .Where(x => x.HasBindingThatStartsWith(modifiers, key))
                                            .Where(featureHotkey => !returnedActions.Contains(featureHotkey.AssociatedActionKey)))
            {
                yield return featureHotkey;

                returnedActions.Add(featureHotkey.AssociatedActionKey);
            }

            // gets all of the keystrokes for this particular feature
            if (_hotKeysByFeature.TryGetValue(featureUniqueId, out var hotkeys))
            {
                foreach (var featureHotkey in hotkeys
                                              .Where(x => x.HasBindingThatStartsWith(modifiers, key))
                                              .Where(featureHotkey => !returnedActions.Contains(featureHotkey.AssociatedActionKey)))
                {
                    yield return featureHotkey;

                    returnedActions.Add(featureHotkey.AssociatedActionKey);

                }
            }
        }

        /// <summary>
        /// All hotkeys of the listed features, global ones included, are replaced by the given set.
        /// Features not listed keep their entries, and Add skips any action key already stored for
        /// the feature.
        /// </summary>
        public void ApplyChanges(IEnumerable<IFeatureHotkey> hotkeys, IEnumerable<IFeature> features)
        {

            if (hotkeys == null) { throw new ArgumentNullException("hotkeys"); }
            if (features == null) { throw new ArgumentNullException("features"); }


            var featureList = features.ToList();

            // remove all of the defaults. we'll move forward with the customized hotkeys entirely
            featureList.Each(x =>
            {
                _globalHotKeys.RemoveAll(item => item.FeatureUniqueId == x.UniqueId);
                _hotKeysByFeature.Remove(x.UniqueId);
            });

            hotkeys.Each(hotkey => Add(hotkey, hotkey.FeatureUniqueId));

            AssociateFeatureActions(featureList);
        }

        /// <summary>
        /// Must run after the hotkeys are stored, since it links the stored items. ToDictionary
        /// throws if a feature's categories repeat an ActionKey. A hotkey that matches no action
        /// stays unlinked.
        /// </summary>
        private void AssociateFeatureActions(IEnumerable<IFeature> featureList)
        {
            // associate the propogated actions with the hotkeys that have action keys.
            // this has already gone through the merge process
            foreach (var feature in featureList)
            {
                if (feature.ActionCategories == null)
                    continue;
                var actions =
                    feature.ActionCategories.SelectMany(x => x.Actions).ToDictionary(x => x.ActionKey, x => x);

                if (_hotKeysByFeature.TryGetValue(feature.UniqueId, out var hotkeys))
                {
                    foreach (var hotkey in hotkeys)
                    {
                        if (actions.TryGetValue(hotkey.AssociatedActionKey, out var matchedAction))
                        {
                            hotkey.AssociateWith(matchedAction);

                            if (matchedAction.IsGlobal)
                            {
                                _globalHotKeys.Add(hotkey);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Global hotkeys need no separate output because each one is also in its feature's list.
        /// </summary>
        public XElement ToXElement()
        {
            var element = new XElement("Hotkeys");

            _hotKeysByFeature.Values
                           .SelectMany(x => x)
                           .Each(x => element.Add(x.ToXElement()));

            return element;
        }

        public void FromXElement(XElement element)
        {
            if (element == null) { throw new ArgumentNullException("element"); }

            // Invalid items are dropped, and the rest are added without action-key deduplication.
            // They enter the global list only if they already carry a global action.
            element
                .Elements()
                .Select(
                    x =>
                    {
                        var item = new HotkeyStoreItem();
                        item.FromXElement(x);
                        return item;
                    })
                .Where(x => x.IsValid)
                .Each(Add);
        }

        /// <summary>
        /// Reads only the per-feature lists, so each stored hotkey appears once, and
        /// DuplicateExists relies on this.
        /// </summary>
        public IEnumerator<IFeatureHotkey> GetEnumerator()
        {
            return _hotKeysByFeature.SelectMany(x => x.Value).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private void Add(HotkeyStoreItem item)
        {
            var existing = _hotKeysByFeature.TryGetValue(item.FeatureUniqueId, out var hotkeys)
                               ? hotkeys
                               : new List<HotkeyStoreItem>();

            _hotKeysByFeature[item.FeatureUniqueId] = existing;
            existing.Add(item);

            if ((item.AssociatedAction != null) && (item.AssociatedAction.IsGlobal))
            {
                _globalHotKeys.Add(item);
            }
        }

        /// <summary>
        /// A non-global action's binding clashes only with the same feature's hotkeys or with
        /// global ones, while a global action's binding clashes with any stored hotkey. For
        /// example, if feature A holds Ctrl+S non-globally, a non-global action in feature B keeps
        /// Ctrl+S, but a global action loses it.
        /// </summary>
        private bool DuplicateExists(IHotkeyBinding binding, Guid featureUniqueId, bool isGlobal)
        {
            if (!isGlobal)
            {
                return this
                    .Any(
                        existing =>
                        existing.HasKeyBinding(binding) && (existing.AssociatedActionIsGlobal || (existing.FeatureUniqueId == featureUniqueId))
                    );
            }

            return this.Any(existing => existing.HasKeyBinding(binding));

        }


        /// <summary>
        /// If the feature already has the action key, ignoring case, the whole set is skipped.
        /// Otherwise clashing bindings are filtered out before the item is stored.
        /// </summary>
        private void Add(IHotkeySet item, Guid featureUniqueId)
        {
            if (!_hotKeysByFeature.TryGetValue(featureUniqueId, out var existing))
            {
                existing = new List<HotkeyStoreItem>();
                _hotKeysByFeature[featureUniqueId] = existing;
            }

            if (
                !existing.Any(
                    x => string.Equals(x.AssociatedActionKey, item.AssociatedActionKey, StringComparison.OrdinalIgnoreCase)))
            {
                var hotkey = new HotkeySet(item.AssociatedActionKey, item.AssociatedActionIsGlobal,
                                           item.KeyBindings.Where(x => !DuplicateExists(x, featureUniqueId, item.AssociatedActionIsGlobal)));

                existing.Add(new HotkeyStoreItem(hotkey, featureUniqueId));
            }
        }
    }
}
