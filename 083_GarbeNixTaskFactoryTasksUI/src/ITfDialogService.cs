/*
 * Message boxes, a loading indicator and a file picker, so the view model opens no dialogs
 * directly and works with any implementation of these members.
 */
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.Tasks.UI
{
    public interface ITfDialogService
    {
        DialogResult ShowMessage(string message, string title);
        DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons);
        void ShowErrorMessage(string message, string title);
        void ShowLoading(string message);
        void HideLoading();
        string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true);
    }
}
