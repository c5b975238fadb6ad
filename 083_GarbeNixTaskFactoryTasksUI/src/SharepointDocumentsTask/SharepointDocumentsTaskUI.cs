/*
 * Implements IDtsTaskUI for the documents task by handing designer services to a Windows Forms
 * editor. Initialize stores the task host and the service provider, and fetches the connection
 * service, the variable service and the connections. GetView passes all of these to a new
 * SharepointDocumentsTaskForm, so Initialize must run before it.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;

namespace GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask
{
    public class SharepointDocumentsTaskUI : IDtsTaskUI
    {
        TaskHost _taskHost;
        Connections _connections;
        IServiceProvider _serviceProvider;
        IDtsConnectionService _connectionService;
        IDtsVariableService _dtsVariableService;

        /// <summary>
        /// Delete and New are empty, so adding or removing the task runs no UI code.
        /// </summary>
        public void Delete(System.Windows.Forms.IWin32Window parentWindow)
        {

        }

        public ContainerControl GetView()
        {
            return new SharepointDocumentsTaskForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService);
        }

        public void Initialize(TaskHost taskHost, IServiceProvider serviceProvider)
        {
            _taskHost = taskHost;
            _serviceProvider = serviceProvider;

            // When the provider returns no object of the requested type, as gives null here.
            IDtsConnectionService connectionService = serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
            _dtsVariableService = _serviceProvider.GetService(typeof(IDtsVariableService)) as IDtsVariableService;
            this._connectionService = connectionService;
            this._connections = connectionService.GetConnections();
        }

        public void New(System.Windows.Forms.IWin32Window parentWindow)
        {

        }
    }
}
