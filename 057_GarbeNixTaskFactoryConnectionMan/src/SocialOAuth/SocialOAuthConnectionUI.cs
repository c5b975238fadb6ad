/*
 * Bridges the SSIS designer's connection-manager hooks to a WPF dialog. Initialize stores the
 * connection manager and service provider, and both New and Edit open SocialOAuthForm bound to
 * that stored connection manager and return its dialog result. Initialize must run before New,
 * which reads the stored service provider.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth
{
    using System;
    using System.Windows.Forms;
    using Microsoft.SqlServer.Dts.Design;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using Microsoft.SqlServer.IntegrationServices.Designer.Model;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class SocialOAuthConnectionUI : IDtsConnectionManagerUI
    {
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        public void Delete(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// The connections collection and UI arguments are not used; the result comes only from the
        /// dialog.
        /// </summary>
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
            // While a paste is in progress, New returns true without opening the dialog. If the
            // provider offers no clipboard service, the dialog is shown as usual.
            IClipboardService clipboardService = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            if (clipboardService != null)
            {
                if (clipboardService.IsPasteActive)
                {
                    return true;
                }
            }

            return EditConnection(parentWindow, connections);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            SocialOAuthForm form = new SocialOAuthForm(mConnectionManager);
            // SocialOAuthForm.Close sets DialogResult to true, so a close requested by its view
            // model yields true here.
            return form.ShowDialog().Value;
        }
    }
}
