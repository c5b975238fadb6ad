/*
 * Puts message boxes and a file-open dialog behind the ITfDialogService interface. The message
 * methods forward to the static MessageHandler, which supplies its default icon and owner.
 */
using System.Windows.Forms;
using Microsoft.Win32;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public interface ITfDialogService
    {
        DialogResult ShowMessage(string message, string title);
        DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons);
        void ShowErrorMessage(string message, string title);
        string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true);
    }

    public class DialogService : ITfDialogService
    {
        public DialogResult ShowMessage(string message, string title)
        {
            return MessageHandler.ShowMessage(message, title);
        }

        public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons)
        {
            return MessageHandler.ShowMessage(message, title, buttons);
        }

        public void ShowErrorMessage(string message, string title)
        {
            MessageHandler.ShowErrorMessage(message, title, null);
        }

        /// <summary>
        /// Returns the chosen path, or an empty string when the user cancels; checkIfFileExists
        /// maps to the dialog's CheckFileExists.
        /// </summary>
        public string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true)
        {
            var openFileDialog = new Microsoft.Win32.OpenFileDialog
            {
                InitialDirectory = initialDirectory,
                Filter = filter,
                CheckFileExists = checkIfFileExists
            };
            var dialogResult = openFileDialog.ShowDialog();
            // ShowDialog returns a nullable bool; only an explicit false counts as cancel, and any
            // other result returns FileName.
            if (dialogResult == false) return string.Empty;
            return openFileDialog.FileName;
        }
    }
}
