/*
 * Groups message boxes, a reusable loading form and a file-open dialog behind ITfDialogService.
 * Each message call passes through to MessageHandler with a fixed Asterisk icon or its error
 * variant. One LoadingForm is created with the service, and ShowLoading and HideLoading show and
 * hide that same instance.
 */
using System.Windows;
using System.Resources;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data.SqlClient;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using ManagedPipeline = Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using ManagedRuntime = Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;

namespace GarbeNix.TaskFactory.Tasks.UI
{
    public class DialogService : ITfDialogService
    {
        /// <summary>
        /// Created once per service and never disposed here: HideLoading only hides it, so the next
        /// ShowLoading reuses it.
        /// </summary>
        private LoadingForm _loading = new LoadingForm();

		public DialogResult ShowMessage(string message, string title)
        {
            return MessageHandler.ShowMessage(message, title, MessageBoxButtons.OK, 
                MessageBoxIcon.Asterisk,null);
        }

        public DialogResult ShowMessage(string message, string title, MessageBoxButtons buttons)
        {
			return MessageHandler.ShowMessage(message, title, buttons, 
                MessageBoxIcon.Asterisk, null);
        }

        public void ShowErrorMessage(string message, string title)
        {
            MessageHandler.ShowErrorMessage(message, title, null, false);
        }

        public void ShowLoading(string message)
        {
            // The label is set before Show, so the form does not appear still showing the previous
            // message.
            _loading.SetLabelText(message);
            _loading.Show();
        }

		public void HideLoading()
		{
		    _loading.Hide();
		}

        public string OpenFileDialog(string filter,
            string initialDirectory, bool checkIfFileExists = true)
        {
            var ofDialog = new Microsoft.Win32.OpenFileDialog()
            {
                InitialDirectory = initialDirectory,
                Filter = filter,
                CheckFileExists = checkIfFileExists
            };

            // ShowDialog returns a nullable bool. A false result yields an empty string instead of
            // a file name.
            if (ofDialog.ShowDialog() == false)
            {
                return string.Empty;
            }

            return ofDialog.FileName;
        }
    }
}
