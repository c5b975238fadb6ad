/*
 * Shows messages and errors through DevExpress message boxes and an error-reporting dialog.
 * ShowErrorMessage builds exception arguments that carry the product version and opens the
 * reporting dialog. If any step of that fails, it falls back to ShowErrorMessageSimple. That
 * method flattens an exception chain into indented text with GetException and swallows its own
 * failures, so neither error method throws to the caller.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using ErrorReporting;

namespace GarbeNix.TaskFactory.Components.UI.TFClasses
{
    public class MessageHandler
    {
        public static DialogResult ShowMessage(string prompt,
             string title = "Information", MessageBoxButtons buttons = MessageBoxButtons.OK,
            MessageBoxIcon icon = MessageBoxIcon.Information, IWin32Window owner = null)
        {
            // The owner may be null, in which case the box has no owner window.
            return XtraMessageBox.Show(owner, prompt, title, buttons, icon);
        }

        public static void ShowErrorMessage(Object prompt, string title = "Error", IWin32Window owner = null, bool bLogToFile = false)
        {
            try
            {
                var exception = String.Empty;
                var submissionDetails = String.Empty;
                var emailAddress = String.Empty;
                var assembly = Assembly.GetExecutingAssembly();
                string productVersion = null;

                if (assembly.Location != null)
                {
                    // Uses the product version, then the file version, then the application's
                    // product version, moving on only when the earlier value is null.
                    productVersion = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion ??
                                          FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion ??
                                          Application.ProductVersion;
                }

                var eArgs = new ExceptionArgs(prompt, "Error", "Task Factory", productVersion, exception, false, submissionDetails,
                    emailAddress);
                ExceptionDialog.ShowException(eArgs);
            }
            catch (Exception)
            {
                // Fallback when the reporting dialog cannot be built or shown; the title is passed
                // on, but the owner is not.
                ShowErrorMessageSimple(prompt, false, title, null);
            }
        }

        public static void ShowErrorMessageSimple(Object prompt, bool bLogToFile = false, string title = "Error",  IWin32Window owner = null)
        {
            try
            {
                var message = GetException(prompt);
                XtraMessageBox.Show(owner, message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Example: an exception "Outer" wrapping "Mid" wrapping "Inner" gives three lines:
        /// "Outer", then "Mid" indented three spaces, then "Inner" indented six. A non-exception
        /// prompt uses ToString, and null gives an empty string.
        /// </summary>
        public static string GetException(object prompt)
        {
            string message;
            var e = prompt as Exception;
            if (e != null)
            {
                var ex = e;
                message = ex.Message;
                int ctr = 0;
                while (ex.InnerException != null)
                {
                    ctr++;
                    ex = ex.InnerException;
                    if (ex == null) { break; }

                    // The indent grows by three spaces per nesting level, so deeper causes appear
                    // further to the right.
                    message += Environment.NewLine + new String(' ', ctr * 3) + ex.Message;
                }
            }
            else
            {
                if (prompt == null) { return String.Empty; }
                message = prompt.ToString();
            }
            return message;
        }
    }
}
