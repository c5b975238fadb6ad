namespace App.PropertyEditors
{
    using System.Windows.Forms;

    /// <summary>
    /// Browse editor whose dialog is an open file picker; the chosen path becomes the string value
    /// once the grid ends the edit.
    /// </summary>
    internal class FileBrowseEditor : BrowseEditorBase
    {
        /// <summary>
        /// Gets the open file dialog.
        /// </summary>
        /// <value>The open file dialog.</value>
        public OpenFileDialog FileDialog
        {
            // Yields null if the element's dialog is not an OpenFileDialog, so callers must check
            // before setting filters on it.
            get { return BrowseElement.Dialog as OpenFileDialog; }
        }

        /// <summary>
        /// Gets the type of the editor dialog.
        /// </summary>
        /// <value>The type of the editor dialog.</value>
        protected override Telerik.WinControls.UI.BrowseEditorDialogType EditorDialogType
        {
            get { return Telerik.WinControls.UI.BrowseEditorDialogType.OpenFileDialog; }
        }
    }
}
