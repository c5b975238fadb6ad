/*
 * An enumerable store of feature hotkeys. Features are registered and edits applied, and a lookup
 * by feature id, modifiers and key returns the hotkeys that start with that key.
 */
using System;
using System.Collections.Generic;
using System.Windows.Input;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IHotkeyStore : IEnumerable<IFeatureHotkey>
    {
        void ApplyChanges(IEnumerable<IFeatureHotkey> hotkeys, IEnumerable<IFeature> features);
        IEnumerable<IFeatureHotkey> FindStartingMatches(Guid featureUniqueId, ModifierKeys modifiers, Key key);
        void RegisterFeatures(IEnumerable<IFeature> features);
    }
}
