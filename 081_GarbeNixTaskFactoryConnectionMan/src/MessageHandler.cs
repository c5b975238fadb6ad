/*
 * Shows information and error dialogs through DevExpress message boxes and the ErrorReporting
 * exception dialog. ShowErrorMessage tries the exception dialog with the product version first. If
 * that throws, it falls back to ShowErrorMessageSimple. The simple path uses GetException to
 * flatten an exception chain into indented text.
 */
using DevExpress.XtraEditors;
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime;
using System.Windows.Forms;
using ErrorReporting;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using Microsoft.Win32;


namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public class MessageHandler
    {
        /// <summary>
        /// The defaults give an OK-only information box with no owner window.
        /// </summary>
        public static DialogResult ShowMessage(string prompt, string title = "Information", MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.Information, IWin32Window owner = null)
        {
            return XtraMessageBox.Show(owner, prompt, title, buttons, icon);
        }

        public static void ShowErrorMessage(object prompt, string title = "Error", IWin32Window owner = null, bool bLogToFile = false)
        {
            try
            {
                var emailAddress = string.Empty;
                var category = string.Empty;
                var securityToken = string.Empty;
                var assembly = Assembly.GetExecutingAssembly();
                string version = null;
                if (assembly.Location != null)
                {
#pragma warning disable 252,253
                    // The version falls back from the file's product version to its file version,
                    // then to the application's product version.
                    version = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion
                        ?? FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion
                        ?? Application.ProductVersion;
#pragma warning restore 252,253
                }
                ExceptionDialog.ShowException(new ExceptionArgs(prompt, "Error", "Task Factory", version, emailAddress, false, category, securityToken));
            }
            catch (Exception)
            {
                // The fallback uses the caller's title; owner is not passed on.
                ShowErrorMessageSimple(prompt, false, title);
            }
        }

        /// <summary>
        /// Any exception while building or showing the box is caught and dropped, so this method
        /// does not throw to its caller.
        /// </summary>
        public static void ShowErrorMessageSimple(object prompt, bool bLogToFile = false, string title = "Error", IWin32Window owner = null)
        {
            try
            {
                var exceptionMessage = GetException(prompt);

                XtraMessageBox.Show(owner, exceptionMessage, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns an empty string for null and ToString for non-exceptions. For an exception, each
        /// inner message follows on its own line, indented three more spaces per level: outer "A"
        /// with inner "B" and inner "C" gives "A", "   B", "      C".
        /// </summary>
        public static string GetException(object prompt)
        {
            string exceptionMessage;
            var exception = prompt as Exception;
            if (exception != null)
            {
                var ex = exception;
                exceptionMessage = ex.Message;
                var nTab = 0;
                while (ex.InnerException != null)
                {
                    nTab++;
                    ex = ex.InnerException;
                    if (ex == null) break;
                    exceptionMessage += Environment.NewLine + new string(' ', nTab * 3) + ex.Message;
                }
            }
            else
            {
                if (prompt == null) return string.Empty;

                exceptionMessage = prompt.ToString();
            }
            return exceptionMessage;
        }
    }
}
