/*
 * Connects the SSIS designer to the social OAuth editing window. The designer calls Initialize
 * first, which stores the connection manager and service provider that New and Edit later use.
 * Both New and Edit then go through EditConnection, which opens SocialOAuthForm modally on that
 * connection manager and reports whether it closed with a positive result. New skips the form
 * entirely while a clipboard paste is in progress and reports success.
 */
using System;
using System.ComponentModel;
using System.Linq;
using DevExpress.XtraEditors;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth {
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SocialOAuthConnectionUI : IDtsConnectionManagerUI {
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        public void Delete(System.Windows.Forms.IWin32Window parentWindow) {

        }

        public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg) {
            return EditConnection(parentWindow, connections);
        }

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider) {
            this.mConnectionManager = connectionManager;
            this.mServiceProvider = serviceProvider;
        }

        public bool New(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg) {
            // support pasting SSIS task from clipboard
            if (mServiceProvider.GetService(typeof(IClipboardService)) is IClipboardService clipBoardService && clipBoardService.IsPasteActive) return true;

            return EditConnection(parentWindow, connections);
        }

        private bool EditConnection(System.Windows.Forms.IWin32Window parentWindow, Connections connections) {
            var form = new SocialOAuthForm(this.mConnectionManager);

            // WPF ShowDialog returns true only when the form closes through its own Close, which
            // sets DialogResult to true. Closing the window any other way gives false, so the
            // designer treats that as a cancelled edit.
            return form.ShowDialog().Value;
        }
    }
}
