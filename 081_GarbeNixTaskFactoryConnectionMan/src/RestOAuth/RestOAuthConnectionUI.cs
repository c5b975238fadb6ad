/*
 * Hooks the designer's connection manager UI calls up to the WPF RestOAuthForm. Initialize stores
 * the connection manager and service provider, and both New and Edit later open the form for that
 * stored manager and return the dialog's result. New skips the dialog while a paste is in
 * progress, and Delete does nothing.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.Views;
using Application = System.Windows.Application;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuthConnectionUI : IDtsConnectionManagerUI
    {
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;


        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow,
                         Connections connections,
                         ConnectionManagerUIArgs connectionUIArg)
        {
            return EditConnection(parentWindow, connections);
        }

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow,
                        Connections connections,
                        ConnectionManagerUIArgs connectionUIArg)
        {
            // When the designer's clipboard service reports an active paste, New accepts the
            // manager as it is without opening the editor.
            var clipService = (mServiceProvider.GetService(typeof(Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService)) as Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService);
            if (clipService != null && clipService.IsPasteActive)
            {
                return true;
            }

            return EditConnection(parentWindow, connections);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            var form = new RestOAuthForm(mConnectionManager);
            var result = form.ShowDialog();
            // ShowDialog returns a nullable bool; the form sets DialogResult to true when it
            // closes itself after Save or Close.
            return result.Value;
        }
    }
}
