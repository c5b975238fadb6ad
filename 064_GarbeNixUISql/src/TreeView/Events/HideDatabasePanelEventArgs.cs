namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event Args for conveying a request to close the host panel within which
    /// the control sits
    /// </summary>
    public class HideDatabasePanelEventArgs : DatabasesTreeViewActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HideDatabasePanelEventArgs"/> class.
        /// </summary>
        public HideDatabasePanelEventArgs()
        {
        }
    }
}
