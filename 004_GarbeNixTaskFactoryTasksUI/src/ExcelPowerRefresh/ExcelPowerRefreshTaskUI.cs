using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Design;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.Views;

namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh
{
    /// <summary>
    /// Names of properties on the task host. They must match the task's property names exactly.
    /// </summary>
    class Constants
    {
        public const string ExcelFilePath = "ExcelFilePath";
        public const string ExecutionTimeout = "ExecutionTimeout";
        public const string RefreshAll = "RefreshAll";
        public const string PowerQueryConnectionsToRefresh = "PowerQueryConnectionsToRefresh";
        public const string PowerPivotSheetsToRefresh = "PowerPivotSheetsToRefresh";
    }
    /// <summary>
    /// Designer UI for the Excel refresh task. Initialize must be called before GetView, since the
    /// view is built from the stored task host.
    /// </summary>
    public class ExcelPowerRefreshTaskUI : IDtsTaskUI
    {
        TaskHost _taskHost;
        Connections _connections;
        System.IServiceProvider _serviceProvider;
        IDtsConnectionService _connectionService;
        IDtsVariableService _dtsVariableService;
        public void Delete(System.Windows.Forms.IWin32Window parentWindow)
        {
            //noop
        }

        /// <summary>
        /// containerControl is supposed to be the View&ViewModel
        /// But since we are sending a control back we need a 
        /// a control and a window to handle it
        /// </summary>
        /// <returns></returns>
        public ContainerControl GetView()
        {

            // The real dialog runs modally here, before the designer gets any control back. The
            // designer then receives the blank form, which closes itself at once with OK.
            ExcelPowerRefreshView view = new ExcelPowerRefreshView(_taskHost);
            view.ShowDialog();
            return new BlankUIForm();
        }

        /// <summary>
        /// we can gain access to services from the
        /// serviceProvider object we receive
        /// </summary>
        /// <param name="taskHost"></param>
        /// <param name="serviceProvider"></param>
        public void Initialize(TaskHost taskHost, System.IServiceProvider serviceProvider)
        {
            _taskHost = taskHost;
            _serviceProvider = serviceProvider;
            // "as" yields null when the service is not provided. The GetConnections call below
            // then throws, so the connection service must be available.
            IDtsConnectionService connectionService 
                = serviceProvider.GetService(typeof (IDtsConnectionService)) 
                    as IDtsConnectionService;
            _dtsVariableService
                = _serviceProvider.GetService(typeof(IDtsVariableService)) 
                as IDtsVariableService;
            _connectionService = connectionService;
            _connections = _connectionService.GetConnections();
           
        }

        public void New(IWin32Window parentWindow)
        {
           //noop
        }
    }
}
