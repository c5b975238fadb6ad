/*
 * Connects the SSIS designer's connection-manager hooks to a WPF dialog for editing a REST
 * connection. Initialize must run first, because it stores the connection manager and service
 * provider that New and EditConnection use later. New and Edit both end in EditConnection, which
 * opens the modal form on the stored connection manager and hands its result back to the designer.
 * During a paste, New returns true at once and no dialog appears.
 */
using System;
using System.Windows.Forms;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.Views;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime;

using Microsoft.SqlServer.IntegrationServices.Designer.Model;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Rest
{
    public class RestConnectionUI : IDtsConnectionManagerUI
    {
        #region Fields

        private ConnectionManager mConnectionManager = null;
        private IServiceProvider mServiceProvider = null;

        #endregion

        #region IDtsConnectionManagerUI Members

        public void Delete(System.Windows.Forms.IWin32Window parentWindow)
        {
            
        }

        public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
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
            var cbs = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;

            if (cbs != null && cbs.IsPasteActive)
            {
                // We are in paste mode so skip showing the UI
                return true;
            }

            // EditConnection will return true if the user pressed the "OK" button        
            return EditConnection(parentWindow, connections);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The parent window and connections arguments are not passed on; the form works only on
        /// the stored connection manager.
        /// </summary>
        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            var richSqlConnectionForm = new RestConnectionForm(mConnectionManager);
            // Unwraps the nullable WPF dialog result. The form's Close method sets DialogResult to
            // true, so closing through it yields true here.
            return richSqlConnectionForm.ShowDialog().Value;
        }

        #endregion
    }
}
