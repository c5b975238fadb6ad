using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;

namespace GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask
{
    /// <summary>
    /// Design-time editor for the document-library task; SSIS calls Initialize before GetView, so
    /// the fields are set when the form is built.
    /// </summary>
    public class SharepointDocumentsTaskUI : IDtsTaskUI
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
            // Hands the form everything gathered in Initialize; the connection and variable
            // services may be null if the host did not provide them.
            return new SharepointDocumentsTaskForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService);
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
            // Both services are looked up with "as", so a missing service yields null rather than
            // an exception.
            IDtsConnectionService connectionService =
                serviceProvider.GetService(typeof (IDtsConnectionService)) as IDtsConnectionService;
            _dtsVariableService =
                _serviceProvider.GetService(typeof (IDtsVariableService)) as IDtsVariableService;

            _connectionService = connectionService;
            // Throws if the host has no IDtsConnectionService, because connectionService is
            // dereferenced without a check.
            _connections = connectionService.GetConnections();
        }

        public void New(IWin32Window parentWindow)
        {
        }

        #endregion
    }
}
