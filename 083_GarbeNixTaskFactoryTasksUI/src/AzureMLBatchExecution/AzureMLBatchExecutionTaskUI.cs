using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.Views;
using GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh;

namespace GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution
{
    /// <summary>
    /// Design-time editor for the Azure ML batch execution task (the runtime's UITypeName). SSIS calls
    /// Initialize first, then GetView.
    /// </summary>
    public class AzureMLBatchExecutionTaskUI : IDtsTaskUI
    {
        private TaskHost _taskHost;
        private Connections _connections;
        private IDtsConnectionService _connectionService;

        public void Delete(IWin32Window parentWindow)
        {
        }

        public ContainerControl GetView()
        {
            // The WPF dialog edits and saves the task modally; the designer then gets a placeholder form.
            var taskForm = new AzureMLBatchExecutionView(_taskHost, _connections, _connectionService);
            taskForm.ShowDialog();
            return new BlankUIForm();
        }

        public void Initialize(TaskHost taskHost, IServiceProvider serviceProvider)
        {
            _taskHost = taskHost;
            _connectionService = serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
            _connections = _connectionService.GetConnections();
        }

        public void New(IWin32Window parentWindow)
        {
        }
    }
}
