using System;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Event data for a change that a handler may refuse by setting Allow to false.
    /// </summary>
    public class ChangingEventArgs : EventArgs
    {
        public ChangingEventArgs()
        {
            this.Allow = true;
        }

        public bool Allow { get; set; }
    }
}
