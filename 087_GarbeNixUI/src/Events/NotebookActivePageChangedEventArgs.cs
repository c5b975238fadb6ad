using System;
using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The page that was active and the page that is active now; either may be null.
    /// </summary>
    public class NotebookActivePageChangedEventArgs : EventArgs
    {
        public NotebookActivePageChangedEventArgs(NotebookPage oldPage, NotebookPage newPage)
        {
            this.OldPage = oldPage;
            this.NewPage = newPage;
        }

        public NotebookPage NewPage { get; private set; }
        public NotebookPage OldPage { get; private set; }
    }
}
