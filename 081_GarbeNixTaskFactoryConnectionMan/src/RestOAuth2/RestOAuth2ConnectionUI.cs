/*
 * Hooks a REST OAuth2 connection manager into the Integration Services designer by showing
 * RestOAuth2Form whenever a connection is created or edited. Initialize must run first, since New
 * reads the stored service provider and both paths pass the stored connection manager to the form.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2
{
    using System.ComponentModel;
    using System.Windows.Forms;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using Microsoft.SqlServer.IntegrationServices.Designer.Model;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views;

    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuth2ConnectionUI : IDtsConnectionManagerUI
    {
        private ConnectionManager mConnectionManager;
        private System.IServiceProvider mServiceProvider;

        /// <summary>
        /// Deleting the connection does nothing here.
        /// </summary>
        public void Delete(IWin32Window parentWindow)
        { }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            return this.EditConnection(parentWindow, connections);
        }

        public void Initialize(ConnectionManager connectionManager, System.IServiceProvider serviceProvider)
        {
            this.mConnectionManager = connectionManager;
            this.mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            IClipboardService clipboardService = this.mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;

            // During a paste, the dialog is skipped and true is returned, so the pasted connection
            // manager is accepted as it is.
            if (clipboardService != null && clipboardService.IsPasteActive)
            {
                return true;
            }

            return this.EditConnection(parentWindow, connections);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            RestOAuth2Form mform = new RestOAuth2Form(this.mConnectionManager);

            // The dialog's result is the return value, and it tells the designer whether the
            // connection was accepted.
            return mform.ShowDialog().Value;
        }
    }
}
