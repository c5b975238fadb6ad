using System;
using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// A notebook page and its index in the page collection.
    /// </summary>
    public class PageEventArgs : EventArgs
    {
        public PageEventArgs(int index, NotebookPage page)
        {
            this.Index = index;
            this.Page = page;
        }

        public int Index { get; private set; }
        public NotebookPage Page { get; private set; }
    }
}
