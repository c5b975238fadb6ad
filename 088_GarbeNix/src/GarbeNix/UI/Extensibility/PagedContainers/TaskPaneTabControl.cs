namespace GarbeNix.UI.Extensibility.PagedContainers
{
    using GarbeNix.UI.PagedContainers;

    /// <summary>
    /// Tab control that holds only task pane pages.
    /// </summary>
    public class TaskPaneTabControl : TabControlCore<TaskPaneTabPage>
    {
        #region CONSTRUCTORS

        public TaskPaneTabControl()
        {
        }

        #endregion
    }
}
