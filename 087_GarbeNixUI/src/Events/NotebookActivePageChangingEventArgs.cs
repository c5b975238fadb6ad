using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Raised before the active notebook page changes; setting Allow to false keeps the current page.
    /// </summary>
    public class NotebookActivePageChangingEventArgs : ChangingEventArgs
    {
        public NotebookActivePageChangingEventArgs(NotebookPage currentPage, NotebookPage newPage)
        {
            this.CurrentPage = currentPage;
            this.NewPage = newPage;
        }

        public NotebookPage CurrentPage { get; private set; }
        public NotebookPage NewPage { get; private set; }
    }
}
