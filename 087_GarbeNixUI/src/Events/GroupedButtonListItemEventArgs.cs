using System;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The item of a grouped button list that was clicked.
    /// </summary>
    public class GroupedButtonListItemEventArgs<T> : EventArgs
    {
        public GroupedButtonListItemEventArgs(T item)
        {
            this.Item = item;
        }

        public T Item { get; private set; }
    }
}
