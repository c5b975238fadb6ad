/*
 * Connects the SSIS designer to the Marketo connection dialog. Initialize stores the connection
 * manager and the service provider, and New and Edit depend on both. Both entry points open a
 * modal MarketoConnectionForm and return its dialog result. New skips the dialog and reports
 * success when a clipboard paste is in progress.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.Views;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo {
    public class MarketoConnectionUI : IDtsConnectionManagerUI
    {
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;
        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            return EditConnection(parentWindow, connections);
        }

        /// <summary>
        /// Must run before New or Edit, because both read these fields.
        /// </summary>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // The cast uses 'as', so a provider that lacks the service gives null, which the check
            // below handles.
            var clipboard = (mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService);
            if (clipboard!= null && clipboard.IsPasteActive)
            {
                return true;
            }
            return EditConnection(parentWindow, connections);
        }

        /// <summary>
        /// Returns the form's DialogResult, which is true only when the form's Close method runs.
        /// </summary>
        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            var form = new MarketoConnectionForm(mConnectionManager);
            return form.ShowDialog().Value;
        }
    }
}
