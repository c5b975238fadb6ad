using System;
using GarbeNix.UI.Wizard;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The chunky tab that has become selected (null when none is).
    /// </summary>
    public class ActiveChunkyTabChangeEventArgs : EventArgs
    {
        public ActiveChunkyTabChangeEventArgs(ChunkyTab tab)
        {
            this.Tab = tab;
        }

        public ChunkyTab Tab { get; private set; }
    }
}
