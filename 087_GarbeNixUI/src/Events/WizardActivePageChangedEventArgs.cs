using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The wizard page that was active and the one that is active now.
    /// </summary>
    public class WizardActivePageChangedEventArgs : NotebookActivePageChangedEventArgs
    {
        public WizardActivePageChangedEventArgs(NotebookPage oldPage, NotebookPage newPage)
            : base(oldPage, newPage)
        {
        }
    }
}
