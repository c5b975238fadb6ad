/*
 * Connects the SSIS designer to the Dynamics connection form. The designer calls Initialize first,
 * which stores the connection manager and the service provider. New and Edit then open a
 * DynamicsConnectionForm modally, initialised with those two and the package's connections. Both
 * report whether the user closed the form with OK.
 */
using System;
using System.Web;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using GarbeNix.TaskFactory.ConnectionManagers.UI;
using System.ComponentModel.Design;
using GarbeNix.TaskFactory.ConnectionManagers;


namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DynamicsConnectionManagerUI : IDtsConnectionManagerUI
    {



        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;




        /// <summary>
        /// Returns without action when the designer deletes the connection.
        /// </summary>
        public void Delete(IWin32Window parentWindow)
        {
            //do nothing here
        }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            return this.EditEmailConnection(parentWindow, connections);
        }

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            this.mConnectionManager = connectionManager;
            this.mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // While the designer's clipboard service reports an active paste, New returns true
            // without showing the form. mServiceProvider must already be set by Initialize, or
            // this line throws.
            IClipboardService clipboardService = this.mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            if (clipboardService != null && clipboardService.IsPasteActive)
                return true;
            return this.EditEmailConnection(parentWindow, connections);
        }


        private bool EditEmailConnection(IWin32Window parentWindow, Connections connections)
        {
            using (DynamicsConnectionForm form = new DynamicsConnectionForm())
            {
                form.Initialize(this.mConnectionManager, this.mServiceProvider, connections);
                // The using block disposes the form after the dialog closes; only DialogResult.OK
                // returns true.
                return form.ShowDialog(parentWindow) == DialogResult.OK;
            }
        }



    }
}
