using System.Windows.Forms;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    /// <summary>
    /// Dialog operations the editor calls to show messages and pick files.
    /// </summary>
    public interface ITfDialogService
    {
        /// <summary>
        /// Returns the button the user chose.
        /// </summary>
        DialogResult ShowMessage(string message, string title);

        /// <summary>
        /// Shows the message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="title">The title.</param>
        /// <param name="buttons">The buttons.</param>
        /// <returns></returns>
        DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons);

        /// <summary>
        /// Shows the error message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="title">The title.</param>
        void ShowErrorMessage(string message, string title);
        /// <summary>
        /// When checkIfFileExists is left out, it defaults to true.
        /// </summary>
        string OpenFileDialog(string filter, string initialDirectory, bool checkIfFileExists = true);
    }
}
