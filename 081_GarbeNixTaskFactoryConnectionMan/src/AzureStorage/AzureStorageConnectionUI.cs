/*
 * Connects the Integration Services designer to a WPF editor for an Azure Storage connection
 * manager. The designer calls Initialize first, which stores the connection manager and service
 * provider. New and Edit then both open AzureStorageConnectionForm over that connection manager
 * and return its dialog result. The one exception is New during a paste, which returns true
 * without showing a dialog.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage
{
    using System;
    using System.Windows.Forms;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using Microsoft.SqlServer.IntegrationServices.Designer.Model;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.Views;

    public class AzureStorageConnectionUI : IDtsConnectionManagerUI
    {
        #region Fields

        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        #endregion

        #region Functions

        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            return EditConnection(parentWindow, connections);
        }

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // During a paste the connection manager is accepted without opening the editor. If no
            // clipboard service is available, the dialog opens as usual.
            var clipboardService = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            if (clipboardService != null && clipboardService.IsPasteActive)
                return true;

            return EditConnection(parentWindow, connections);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            var editor = new AzureStorageConnectionForm(mConnectionManager);
            return editor.ShowDialog().Value;
        }

        #endregion
    }
}
