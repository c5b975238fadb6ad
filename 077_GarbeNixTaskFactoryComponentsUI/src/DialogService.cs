using System.Windows.Forms;
using GarbeNix.TaskFactory.Components.UI.TFClasses;

namespace GarbeNix.TaskFactory.Components.UI
{
    /// <summary>
    /// The dialogs the component editors show: messages through MessageHandler and the WPF open-file dialog.
    /// </summary>
    public class DialogService : ITfDialogService
    {
        public DialogResult ShowMessage(string message, string title)
        {
            return MessageHandler.ShowMessage(message, title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, null);
        }

        public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons)
        {
            return MessageHandler.ShowMessage(message, title, buttons, MessageBoxIcon.Asterisk, null);
        }

        public void ShowErrorMessage(string message, string title)
        {
            MessageHandler.ShowErrorMessage(message, title, null, false);
        }

        public string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true)
        {
            var ofDialog = new Microsoft.Win32.OpenFileDialog
            {
                InitialDirectory = initialDirectory,
                Filter = filter,
                CheckFileExists = checkIfFileExists
            };

            if (ofDialog.ShowDialog() == false)
            {
                return string.Empty;
            }

            return ofDialog.FileName;
        }
    }
}
