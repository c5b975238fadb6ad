/*
 * Wraps WinForms message boxes, error messages and an open-file dialog behind one interface.
 * SocialOAuthViewModel reports every one of its results and errors through ShowMessage.
 */
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public interface ITfDialogService
    {
        DialogResult ShowMessage(string message, string title);
        DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons);
        void ShowErrorMessage(string message, string title);
        string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true);
    }
}
