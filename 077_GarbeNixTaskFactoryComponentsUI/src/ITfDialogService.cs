/*
 * Defines a dialog service for message boxes that return a Windows Forms DialogResult, error
 * messages, and a file-open dialog that returns a path string.
 */
using System.Windows.Forms;


namespace GarbeNix.TaskFactory.Components.UI
{
    public interface ITfDialogService
    {
        DialogResult ShowMessage(string message, string title);
        DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons);
        void ShowErrorMessage(string message, string title);
        /// <summary>
        /// Callers that omit the last argument pass true for checkIfFileExists.
        /// </summary>
        string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true);
    }

}
