using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using ErrorReporting;

namespace GarbeNix.TaskFactory.Tasks.UI.TFClasses
{
    /// <summary>
    /// Message boxes of the task editors; errors go to the shared error dialog (ErrorReporting).
    /// </summary>
    public class MessageHandler
    {
        public static DialogResult ShowMessage(string prompt, string title = "Information", MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.Information, IWin32Window owner = null)
        {
            return XtraMessageBox.Show(owner, prompt, title, buttons, icon);
        }

        /// <summary>
        /// Falls back to a plain message box when the error dialog can't be shown.
        /// </summary>
        public static void ShowErrorMessage(object prompt, string title = "Error", IWin32Window owner = null, bool bLogToFile = false)
        {
            try
            {
                var assembly = Assembly.GetExecutingAssembly();
                string version = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion
                    ?? FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion
                    ?? Application.ProductVersion;
                ExceptionDialog.ShowException(new ExceptionArgs(prompt, "Error", "Task Factory", version, string.Empty, false, string.Empty, string.Empty));
            }
            catch (Exception)
            {
                try
                {
                    XtraMessageBox.Show(owner, GetException(prompt), title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// An exception's inner messages follow on their own lines, indented three spaces a level.
        /// </summary>
        public static string GetException(object prompt)
        {
            var exception = prompt as Exception;
            if (exception == null)
                return prompt == null ? string.Empty : prompt.ToString();

            string message = exception.Message;
            int level = 0;
            while (exception.InnerException != null)
            {
                level++;
                exception = exception.InnerException;
                message += Environment.NewLine + new string(' ', level * 3) + exception.Message;
            }

            return message;
        }
    }
}
