/*
 * Identifies a status bar label by a string key; null is rejected, while an empty key is accepted.
 */
using System;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    internal class StatusBarLabel : IStatusBarLabel
    {
        public StatusBarLabel(string key)
        {
            if (key == null) { throw new ArgumentNullException("key"); }

            Key = key;
        }

        public string Key { get; private set; }
    }
}
