/*
 * Connects a SharePoint documents connection manager to the SSIS designer. The designer first
 * calls Initialize, which stores the connection manager and the service provider. It then calls
 * New or Edit, and both open SharepointDocumentsConnectionForm modally through EditConnection. New
 * skips the form while a paste is active, and Delete does nothing.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Design;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SharepointDocuments
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SharepointDocumentsConnectionUI : IDtsConnectionManagerUI
    {
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        #region IDtsConnectionManagerUI Members

        public void Delete(IWin32Window parentWindow)
        {
            // Do nothing
        }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // The UI arguments are ignored, and the result is true only when the form closed with
            // OK.
            return EditConnection(parentWindow, connections);
        }

        /// <summary>
        /// Sets the context for the connection manager UI.
        /// </summary>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // Check if we are pasting an existing connection manager; do nothing if we are pasting.
            var connectionMgrSvc = (IDtsClipboardService)mServiceProvider.GetService(typeof(IDtsClipboardService));
            // If the clipboard service is not available, GetService gives null, the paste check is
            // skipped and the form opens.
            if (connectionMgrSvc != null && connectionMgrSvc.IsPasteActive)
                return true;

            return EditConnection(parentWindow, connections);
        }

        #endregion IDtsConnectionManagerUI Members

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            // The using block disposes the form once ShowDialog returns, whether the user
            // confirmed or cancelled.
            using (var frm = new SharepointDocumentsConnectionForm())
            {
                frm.Initialize(mConnectionManager, mServiceProvider, connections);

                return frm.ShowDialog(parentWindow) == DialogResult.OK;
            }
        }
    }
}
