/*
 * Implements IDtsTaskUI for the Excel power refresh task by opening a WPF editor. Initialize
 * stores the task host and looks up the connection and variable services from the provider.
 * GetView depends on Initialize having run first, because it opens the WPF window modally with the
 * stored task host and returns an empty form once the window closes.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.Views;

namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh
{
    public class ExcelPowerRefreshTaskUI : IDtsTaskUI
    {
        private TaskHost _taskHost;
        private Connections _connections;
        private IServiceProvider _serviceProvider;
        private IDtsConnectionService _connectionService;
        private IDtsVariableService _dtsVariableService;

        public void Delete(IWin32Window parentWindow)
        {

        }

        public ContainerControl GetView()
        {
            var view = new ExcelPowerRefreshView(_taskHost);
            // ShowDialog blocks until the window closes, so the returned form is created only
            // after editing has ended.
            view.ShowDialog();

            return new BlankUIForm();
        }

        public void Initialize(TaskHost taskHost, IServiceProvider serviceProvider)
        {
            this._taskHost = taskHost;
            this._serviceProvider = serviceProvider;

            var connectionService = serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
            this._dtsVariableService = this._serviceProvider.GetService(typeof(IDtsVariableService)) as IDtsVariableService;
            this._connectionService = connectionService;
            this._connections = connectionService.GetConnections();
        }

        public void New(IWin32Window parentWindow)
        {

        }
    }
}
