/*
 * Base for user actions whose key, name, description and global flag are fixed at construction;
 * subclasses supply only the Execute delegate, while CategoryName can still be set afterwards.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    public abstract class ActionBase : IUserAction
    {
        protected ActionBase([Localizable(false)]string key, string name, string description, bool isGlobal, IEnumerable<IHotkeyBinding> bindings)
        {
            ActionKey = key;
            Name = name;
            Description = description;
            IsGlobal = isGlobal;
            // The bindings are copied into a new list, so later changes to the caller's sequence
            // don't reach DefaultHotkey, and a null sequence throws here.
            DefaultHotkey = new HotkeySet(key, isGlobal, new List<IHotkeyBinding>(bindings));
        }

        public string ActionKey { get; private set; }

        public string CategoryName { get; set; }

        public IHotkeySet DefaultHotkey { get; private set; }

        public string Description { get; private set; }

        public bool IsGlobal { get; private set; }

        public string Name { get; private set; }

        public abstract Action Execute { get; }
    }
}
