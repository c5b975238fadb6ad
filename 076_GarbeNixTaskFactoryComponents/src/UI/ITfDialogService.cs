/*
 * Lets UI code show messages and pick a file through ITfDialogService rather than calling dialogs
 * directly. DialogService passes messages to TFClasses.MessageHandler, and it uses the
 * Microsoft.Win32 OpenFileDialog rather than the Windows Forms one.
 */
using System;
using System.Windows.Forms;
using GarbeNix.TaskFactory.Components.UI.TFClasses;

namespace GarbeNix.TaskFactory.Components.UI
{
    using System;
    using System.Windows.Forms;
    using TFClasses;
    using Microsoft.Win32;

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
            // Both ShowMessage overloads use the Asterisk icon; this one fixes the button to OK.
            return TFClasses.MessageHandler.ShowMessage(message, title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, null);
        }

        public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons)
        {
            return TFClasses.MessageHandler.ShowMessage(message, title, buttons, MessageBoxIcon.Asterisk, null);
        }

        public void ShowErrorMessage(string message, string title)
        {
            TFClasses.MessageHandler.ShowErrorMessage(message, title, null, false);
        }

        public string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true)
        {
            Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog()
            {
                InitialDirectory = initialDirectory,
                Filter = filter,
                CheckFileExists = checkIfFileExists
            };

            bool? result = ofd.ShowDialog();

            // A cancelled dialog returns String.Empty rather than null, so callers test for an
            // empty string.
            if (result == false)
                return String.Empty;

            return ofd.FileName;
        }
    }
}
