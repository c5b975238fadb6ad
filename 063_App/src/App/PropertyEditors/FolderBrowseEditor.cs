namespace App.PropertyEditors
{
    using Telerik.WinControls.UI;

    /// <summary>
    /// Browse editor that uses a folder picker; the chosen folder path is the string value.
    /// </summary>
    internal class FolderBrowseEditor : BrowseEditorBase
    {
        /// <summary>
        /// Gets the type of the editor dialog.
        /// </summary>
        /// <value>The type of the editor dialog.</value>
        protected override BrowseEditorDialogType EditorDialogType
        {
            get { return BrowseEditorDialogType.FolderBrowseDialog; }
        }
    }
}
