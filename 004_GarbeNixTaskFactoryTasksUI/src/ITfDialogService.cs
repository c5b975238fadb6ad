/*
 * Declares the dialog operations view models call: message boxes returning a DialogResult, error
 * messages, a loading indicator shown and hidden, and a file picker returning a path.
 */
using System;
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.Tasks.UI
{
    public interface ITfDialogService
    {
        DialogResult ShowMessage(String message, String title);
        DialogResult ShowMessage(String message, String title, MessageBoxButtons buttons);
        void ShowErrorMessage(String message, String title);
        void ShowLoading(string message);
        void HideLoading();
        String OpenFileDialog(String filter, String initialDirectory, bool checkIfFileExists = true);
    }
}
