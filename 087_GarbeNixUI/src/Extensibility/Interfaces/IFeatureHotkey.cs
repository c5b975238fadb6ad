/*
 * A hotkey set tied to one feature's GUID and action, copyable through Clone.
 */
using System;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IFeatureHotkey : IHotkeySet
    {
        IUserAction AssociatedAction { get; }
        Guid FeatureUniqueId { get; }
        IFeatureHotkey Clone();
    }
}
