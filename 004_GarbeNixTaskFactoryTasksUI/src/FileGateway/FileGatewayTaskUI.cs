/*
 * Lets the SSIS designer edit the file gateway task. Initialize stores the task host and gets the
 * connection and variable services from the service provider. GetView opens a WPF
 * FileGatewayTaskView over the stored host, connections and connection service, so Initialize must
 * run before GetView. The window is shown modally inside GetView, so the call returns only after
 * the user closes it, and the designer then receives a separate BlankUIForm. The Constants class
 * holds string names whose values match their identifiers.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh;
using GarbeNix.TaskFactory.Tasks.UI.FileGatewayTask.Views;

namespace GarbeNix.TaskFactory.Tasks.UI.FileGateway
{
    /// <summary>
    /// Each constant's value is the exact text of its own name; for example, FileType is
    /// "FileType".
    /// </summary>
    class Constants
    {
        public const string SourceFilePath = "SourceFilePath";
        public const string ValidationMode = "ValidationMode";
        public const string SourceFileColumnDefinitions = "SourceFileColumnDefinitions";
        public const string FilePropertiesValidationRules = "FilePropertiesValidationRules";
        public const string RowValidationRules = "RowValidationRules";
        public const string ValidRowsOutputFilePath = "ValidRowsOutputFilePath";
        public const string InvalidRowsOutputFilePath = "InvalidRowsOutputFilePath";

        public const string FileType = "FileType";
        public const string FileReaderSettings = "FileReaderSettings";
    }

    public class FileGatewayTaskUI : IDtsTaskUI
    {
        #region Private Fields

        private TaskHost _taskHost;
        private Connections _connections;
        private IServiceProvider _serviceProvider;
        private IDtsConnectionService _connectionService;
        private IDtsVariableService _dtsVariableService;

        #endregion

        #region IDtsTaskUI Members

        public void Delete(IWin32Window parentWindow)
        {
        }

        public ContainerControl GetView()
        {
            // ShowDialog blocks until the window closes. The view builds its own view model from
            // the task host passed here.
            var taskForm = new FileGatewayTaskView(_taskHost, _connections, _connectionService);
            taskForm.ShowDialog();
            return new BlankUIForm();
            
        }

        /// <summary>
        /// Initializes the UI with run-time components that the task uses at run time and which are provided
        /// by SSIS at run time. including:  TaskHost as an instance of the task
        ///  IServiceProvider 
        /// </summary>
        /// <param name="taskHost"></param>
        /// <param name="serviceProvider"></param>
        public void Initialize(TaskHost taskHost, IServiceProvider serviceProvider)
        {
            _taskHost = taskHost;
            _serviceProvider = serviceProvider;
            // The host must supply IDtsConnectionService, because the result of this as-cast is
            // used directly to fetch the connections.
            IDtsConnectionService connectionService =
                serviceProvider.GetService(typeof (IDtsConnectionService)) as IDtsConnectionService;
            _dtsVariableService =
                _serviceProvider.GetService(typeof (IDtsVariableService)) as IDtsVariableService;

            _connectionService = connectionService;
            _connections = connectionService.GetConnections();
        }

        public void New(IWin32Window parentWindow)
        {
        }

        #endregion
    }
}
