using System;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;

namespace GarbeNix.UI.Dialog
{
    /// <summary>
    /// Routes message boxes and pickers through one owner so they stay in front of the calling
    /// window; all dialogs share the title fixed at construction.
    /// </summary>
    public class DialogProvider : IDialogProvider
    {
        private readonly string customTitle;
        /// <summary>
        /// Called on every dialog rather than once, so the owner is looked up at show time; a null
        /// accessor means dialogs have no owner.
        /// </summary>
        private readonly Func<Control> dependencyObjectAccessor;

        public DialogProvider(Func<Control> findOwner, string dialogTitle)
        {
            dependencyObjectAccessor = findOwner;
            // A null title falls back to the application's product name, so every dialog caption
            // is non-empty unless the product name itself is.
            customTitle = dialogTitle ?? System.Windows.Forms.Application.ProductName;
        }

        /// <summary>
        /// Null when no accessor was given or it finds no owner; callees receive null in that case.
        /// </summary>
        protected Control Owner => dependencyObjectAccessor == null ? null : dependencyObjectAccessor();

        /// <summary>
        ///     Moves the window in front of owner.
        /// </summary>
        /// <typeparam name="T">WPF System.Windows.Window</typeparam>
        /// <param name="window">The window to move</param>
        /// <returns></returns>
        public T ApplyOwner<T>(T window) where T : Window
        {
            var owner = Owner;

            if (owner != null)
            {
                // Setting the interop owner is what ties the WPF window to the WinForms owner; the
                // helper itself is not kept, because the owner handle stays set on the window.
                new WindowInteropHelper(window) { Owner = owner.Handle };
            }

            // Returns the same window so the call can be chained before ShowDialog; with no owner
            // it is returned unchanged.
            return window;
        }

        /// <summary>
        /// Shows a modal Folder Picker dialog.
        /// </summary>
        /// <param name="folderName">The resulting filename of the selected folder.</param>
        /// <param name="description">Description of the dialog.</param>
        /// <param name="default">Which folder should start selected (optional).</param>
        /// <returns></returns>
        public bool GetFolder(out string folderName, string description, string @default)
        {
            // Owner is read here, at call time, so the picker attaches to whatever window
            // currently hosts the control.
            return FileHandler.GetFolder(out folderName, description, @default, Owner);
        }

        /// <summary>
        /// Shows a modal Open File dialog.
        /// </summary>
        /// <param name="fileName">The resulting filename of the selected file.</param>
        /// <param name="extension">Extension that the user should add if they type any name (i.g. ".txt", ".xml").</param>
        /// <param name="filter">File type filter that limits to filenames whose extensions are accepted (i.g. "Text Files (*.txt)|*.txt |All Files (*.*)|*.*").</param>
        /// <param name="title">String to display as the title of the open dialog.</param>
        /// <param name="initialFolder">The initial directory in which to start browsing for the file (ex. @"C:\Users").</param>
        /// <returns></returns>
        public bool GetOpenFileName(out string fileName, string extension, string filter, string title,
                                    string initialFolder)
        {
            return FileHandler.GetOpenFileName(out fileName, extension, filter, title, initialFolder, Owner);
        }

        /// <summary>
        /// Shows a modal Save File dialog.
        /// </summary>
        /// <param name="fileName">The resulting filename of the selected file.</param>
        /// <param name="extension">Extension that the user should add if they type any name (i.g. ".txt", ".xml").</param>
        /// <param name="filter">File type filter that limits to filenames whose extensions are accepted (i.g. "Text Files (*.txt)|*.txt |All Files (*.*)|*.*").</param>
        /// <param name="title">String to display as the title of the open dialog.</param>
        /// <param name="default">Suggested file name (optional).</param>
        /// <param name="initialFolder">The initial directory in which to start browsing for the file (ex. @"C:\Users").</param>
        /// <returns></returns>
        public bool GetSaveFileName(out string fileName, string extension, string filter, string title,
                                    string @default,
                                    string initialFolder)
        {
            return FileHandler.GetSaveFileName(out fileName, extension, filter, title, @default, initialFolder, Owner);
        }

        /// <summary>
        /// Error, info and warning all share the provider's title, not a per-call caption.
        /// </summary>
        public void ShowError(string instruction, string content)
        {
            ErrorDialog.Show(instruction, content, customTitle, Owner);
        }

        public void ShowInfo(string instruction, string content)
        {
            InfoDialog.Show(instruction, content, customTitle, Owner);
        }

        public void ShowWarning(string instruction, string content)
        {
            WarningDialog.Show(instruction, content, customTitle, Owner);
        }

        /// <summary>
        /// True means the user chose Yes; what the type argument changes is decided by YesNoDialog.
        /// </summary>
        public bool ShowYesNo(DialogType type, string instruction, string content)
        {
            return YesNoDialog.Show(type, instruction, content, customTitle, Owner);
        }
    }
}
