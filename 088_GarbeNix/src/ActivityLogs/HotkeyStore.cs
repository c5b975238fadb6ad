/*
 * Keeps hotkeys grouped by feature id, plus a separate list of those whose action is global, and
 * answers key-press lookups from both. Hotkeys come in from XML through FromXElement (Load reads a
 * file this way), from feature defaults through RegisterFeatures, or from edits through
 * ApplyChanges. The last two drop key bindings that are already taken, then call
 * AssociateFeatureActions to link each hotkey to its action by key and to fill the global list.
 * FindStartingMatches checks global hotkeys first, then the current feature's. ToXElement writes
 * the stored hotkeys back out, and load failures are kept as warnings instead of being thrown.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Extensibility;
using GarbeNix.UI.Extensibility.Interfaces;
using IO = System.IO;
using GarbeNix.UI.Helper;
using System.Windows.Input;

namespace ActivityLogs
{
    class HotkeyStore : IHotkeyStore, IXElementSerializable, IEnumerable<IFeatureHotkey>
    {
        /// <summary>
        /// IFeatureHotkeys will always have a unique hotkey.  Hotkeys can only be global or per feature.
        /// </summary>
        readonly Dictionary<Guid, List<HotkeyFeature>> _hotKeysByFeature = new Dictionary<Guid, List<HotkeyFeature>>();

        /// <summary>
        /// List of global hotkeys.  Should contain all hotkeys with IsGlobal = true.
        /// </summary>
        readonly List<HotkeyFeature> _globalHotkeys = new List<HotkeyFeature>();

        /// <summary>
        /// Filled by Load and exposed through LoadWarnings; this class only adds to it.
        /// </summary>
        readonly List<LoadWarning> _loadWarnings = new List<LoadWarning>();

        public HotkeyStore()
        {
            
        }

        public IEnumerable<LoadWarning> LoadWarnings
        {
            get { return _loadWarnings; }
        }
        /// <summary>
        /// Enumerates the store.
        /// </summary>
        public IEnumerator<IFeatureHotkey> GetEnumerator()
        {
            // Walks only the per-feature lists; every entry in _globalHotkeys also sits in one of
            // these lists, so walking both would yield it twice.
            return _hotKeysByFeature.SelectMany(x => x.Value).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Adds with no duplicate check; FromXElement uses it for deserialized hotkeys, which may
        /// already carry an associated action.
        /// </summary>
        private void Add(HotkeyFeature item)
        {
            List<HotkeyFeature> orAddValue;

            // The first hotkey seen for a feature creates that feature's list.
            if (!_hotKeysByFeature.TryGetValue(item.FeatureUniqueId, out orAddValue))
            {
                orAddValue = new List<HotkeyFeature>();
                _hotKeysByFeature.Add(item.FeatureUniqueId, orAddValue);
            }

            orAddValue.Add(item);

            // Only hotkeys already tied to a global action go in here; the rest are added later by
            // AssociateFeatureActions once their action is known.
            if (item.AssociatedAction != null && item.AssociatedAction.IsGlobal)
            {
                _globalHotkeys.Add(item);
            }
        }

        /// <summary>
        /// Only adds if this is not a duplicate.
        /// </summary>
        private void Add(IHotkeySet item, Guid featureUniqueId)
        {
            // See if any hotkeys already exist with the same action and feature.
            // We don't want to add a new HotkeyFeature with the same actions.

            List<HotkeyFeature> orAddValue;

            if (!_hotKeysByFeature.TryGetValue(featureUniqueId, out orAddValue))
            {
                orAddValue = new List<HotkeyFeature>();
                _hotKeysByFeature.Add(featureUniqueId, orAddValue);
            }

            // The whole set is skipped if the feature already has a hotkey for this action key,
            // ignoring case, so "Save" and "save" count as the same action.
            if (!orAddValue.Any(
                    x =>
                    string.Equals(x.AssociatedActionKey, item.AssociatedActionKey,
                                  StringComparison.OrdinalIgnoreCase)))
            {
                // Each binding is checked on its own against the stored hotkeys, so a set can lose
                // some or all of its bindings and still be added.
                IHotkeySet nonDuplicatedKeyBindings = new HotkeySet(item.AssociatedActionKey,
                                                                    item.AssociatedActionIsGlobal,
                                                                    item.KeyBindings.Where(
                                                                        x =>
                                                                        !DuplicateExists(x,
                                                                                         featureUniqueId,
                                                                                         item.AssociatedActionIsGlobal)));
                orAddValue.Add(new HotkeyFeature(nonDuplicatedKeyBindings, featureUniqueId));
            }
        }

        /// <summary>
        /// A global binding is blocked by the same binding anywhere in the store. A local binding
        /// is blocked only by a global hotkey or one in the same feature, so two features may reuse
        /// a key locally.
        /// </summary>
        private bool DuplicateExists(IHotkeyBinding binding, Guid featureUniqueId, bool isGlobal)
        {
            // Global Hotkeys must not previously exist across features -- All features.
            if (isGlobal)
            {
                return this.Any(existing => existing.HasKeyBinding(binding));
            }

            // Local Hotkeys must not have a hotkey defined in the same scope (feature)
            return
                this.Any(
                    existing =>
                    existing.HasKeyBinding(binding) && (existing.AssociatedActionIsGlobal ||
                                                        existing.FeatureUniqueId == featureUniqueId));
        }

        public void RegisterFeatures(IEnumerable<IFeature> features)
        {
            // Materialized because the features are walked twice: once to add defaults, then to
            // associate actions.
            List<IFeature> list = features.ToList();

            list.Each(
                feature =>
                    { 
                    feature.GetDefaultHotkeys()
                           .Each(
                               hotkey =>
                               Add(hotkey, feature.UniqueId));
                    });
            // Runs after all adds so that every new hotkey can be linked to its action.
            AssociateFeatureActions(list);
        }

        public void ApplyChanges(IEnumerable<IFeatureHotkey> hotkeys, IEnumerable<IFeature> features)
        {
            if (hotkeys == null) {
                throw new ArgumentNullException("hotkeys");
            }
            if (features == null) {
                throw new ArgumentNullException("features");
            }
            // Also materialized, since it is walked both for removal and for association.
            List<IFeature> list = features.ToList();

            list.Each(
                x =>
                    { 
                    // Clears both structures for each listed feature before re-adding, so features
                    // not passed keep their current hotkeys.
                    _globalHotkeys.RemoveAll(item => item.FeatureUniqueId == x.UniqueId);
                    _hotKeysByFeature.Remove(x.UniqueId);
                    }
                );
            // Goes through the duplicate-filtering Add. Hotkeys for a feature missing from
            // features are added, but AssociateFeatureActions never visits that feature.
            hotkeys.Each(hotkey => Add(hotkey, hotkey.FeatureUniqueId));
            AssociateFeatureActions(list);
        }

        /// <summary>
        /// Associates HotkeyFeatures to their associated IUserActions, via the feature.ActionCategories and matching keys.
        /// </summary>
        private void AssociateFeatureActions(IEnumerable<IFeature> featureList)
        {
            //Associate HotkeyFeatures with the correct IUserAction based on the Feature
            foreach (IFeature feature in featureList)
            {
                // Some features are headers and have no user actions
                if (feature.ActionCategories == null)
                {
                    continue;
                }

                // ToDictionary throws ArgumentException if two actions of one feature share the
                // same ActionKey (compared case-sensitively).
                Dictionary<string, IUserAction> dic = feature.ActionCategories.SelectMany(x => x.Actions)
                                                             .ToDictionary(x => x.ActionKey);

                List<HotkeyFeature> list;
                if (!_hotKeysByFeature.TryGetValue(feature.UniqueId, out list))
                {
                    continue;
                }

                foreach (HotkeyFeature hotkey in list)
                {
                    IUserAction userAction;

                    // A hotkey whose key matches none of the feature's actions stays unassociated
                    // and never enters the global list.
                    if (dic.TryGetValue(hotkey.AssociatedActionKey, out userAction))
                    {
                        hotkey.AssociateWith(userAction);

                        if (userAction.IsGlobal)
                        {
                            _globalHotkeys.Add(hotkey);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets all hotkeys that match the ModifierKeys and key
        /// </summary>
        public IEnumerable<IFeatureHotkey> FindStartingMatches(Guid featureUniqueId, ModifierKeys modifiers, Key key) {
            // Holds the action keys already returned, so an action matched by a global hotkey is
            // not returned again from the feature's list. Because this is an iterator, nothing
            // runs until the result is enumerated.
            HashSet<string> closedHashSet = new HashSet<string>();
            var matchingHotkeys = _globalHotkeys
                 .Where(x => x.HasBindingThatStartsWith(modifiers, key))
                 .Where(featureHotkey => !closedHashSet.Contains(featureHotkey.AssociatedActionKey));

            foreach (var globalHotkey in matchingHotkeys)
            {
                closedHashSet.Add(globalHotkey.AssociatedActionKey);
                yield return globalHotkey;
            }

            List<HotkeyFeature> hotList;

            // If the feature has no hotkeys, only global matches are returned.
            if (_hotKeysByFeature.TryGetValue(featureUniqueId, out hotList))
            {
                var hotKeyList = hotList.Where(x => x.HasBindingThatStartsWith(modifiers, key))
                 .Where(featureHotkey => !closedHashSet.Contains(featureHotkey.AssociatedActionKey));

                foreach(var hotkey in hotKeyList) {
                    closedHashSet.Add(hotkey.AssociatedActionKey);
                    yield return hotkey;
                }
            }
        }

        /// <summary>
        /// XML parse errors and IO errors become warnings and leave the store as it was; other
        /// exceptions propagate to the caller.
        /// </summary>
        public void Load(string fileName)
        {
            try
            {
                this.LoadContentFrom(fileName);
            }
            catch (XmlException)
            {
                this._loadWarnings.Add(new HotkeysFileLoadWarning(fileName));
            }
            catch (IO.IOException)
            {
                _loadWarnings.Add(new LockedFileLoadWarning(ActivityMessages.HotkeyStore_ContentDescription, fileName));
            }
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Each child element is parsed into its own HotkeyFeature. Invalid ones are dropped
            // without a warning, and valid ones skip the duplicate checks that RegisterFeatures
            // and ApplyChanges apply.
            element.Elements()
                   .Select(x =>
                {
                    HotkeyFeature y = new HotkeyFeature();
                    y.FromXElement(x);
                    return y;
                }
            )
                    .Where(x => x.IsValid)
                    .Each(y => Add(y));
        }

        public XElement ToXElement()
        {
            XElement element = new XElement("Hotkeys");
            // Writes one child per stored hotkey under a root named "Hotkeys", the same shape
            // FromXElement reads back.
            _hotKeysByFeature.Values.SelectMany(x => x).Each(x => element.Add(x.ToXElement()));
            return element;
        }
    }
}
