using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// Raised before the wizard moves between pages. StartPage is the page the navigation began on,
    /// which differs from CurrentPage while a multi-page jump is walked step by step.
    /// </summary>
    public class WizardActivePageChangingEventArgs : NotebookActivePageChangingEventArgs
    {
        public WizardActivePageChangingEventArgs(NotebookPage currentPage, NotebookPage newPage, NotebookPage startPage, WizardPageChangeDirection direction)
            : base(currentPage, newPage)
        {
            this.StartPage = startPage;
            this.Direction = direction;
        }

        public WizardPageChangeDirection Direction { get; private set; }
        public NotebookPage StartPage { get; private set; }
    }
}
