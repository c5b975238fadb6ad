using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Design;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth
{
    /// <summary>
    /// An interface that tells the Integration Services designer which user interface elements to display for a 
    /// connection manager. To implement a connection manager, a class must implement this interface. 
    /// <para/>
    /// This connection manager user interface implements Microsoft's IDTSConnectionManageUI interface to
    /// create a user interface for the social OAuth connection manager in BIDS in addition to reading 
    /// and writing to the DTSX file.
    ///     (http://technet.microsoft.com/en-us/library/ms136999(v=SQL.110).aspx)
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class SocialOAuthConnectionUI : IDtsConnectionManagerUI
    {
        /// <summary>Gets or sets the connection manager. </summary>
        /// <returns>The <see cref="T:Microsoft.SqlServer.Dts.Runtime.ConnectionManager" /> to be used by the user interface.</returns>
        private ConnectionManager mConnectionManager = null;

        /// <summary>Gets or sets the service provider. </summary>
        /// <returns>The <see cref="T:System.IServiceProvider" /> to be used by the user interface.</returns>
        private IServiceProvider mServiceProvider = null;

        /// <summary>
        /// Called when the connection manager is deleted. Nothing needs to be cleaned up.
        /// </summary>
        public void Delete(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Displays a user interface in which the properties of the connection manager can be set.
        /// </summary>
        /// <returns>
        /// true if the connection manager is edited successfully, otherwise false.
        /// </returns>
        /// <param name="parentWindow">
        /// An IWin32Window interface that the user interface should use as the parent of the 
        /// modal dialog box it displays.
        /// </param>
        /// <param name="connections">
        /// A Connections collection that contains all the connections in the package.
        /// </param>
        /// <param name="connectionUIArg">
        /// A ConnectionManagerUIArgs struct. Not available in all versions of SQL Server.
        /// </param>
        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // Edit and New open the same dialog, and connectionUIArg is not used.
            return EditConnection(parentWindow, connections);
        }

        /// <summary>
        /// Initialize the connection manager user interface. Initialize must be called before 
        /// any other IDtsConnectionManagerUI methods.
        /// </summary>
        /// <param name="connectionManager">
        /// The ConnectionManager object that contains the connection to edit.
        /// </param>
        /// <param name="serviceProvider">
        /// The Integration Services designer IServiceProvider object that provides access to 
        /// services in the Integration Services designer.
        /// </param>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            // New reads mServiceProvider, so Initialize must have run before New is called.
            this.mConnectionManager = connectionManager;
            this.mServiceProvider = serviceProvider;
        }

        /// <summary>
        /// Displays a user interface in which the property values of the new connection manager can be set.
        /// </summary>
        /// <returns>
        /// true if the connection manager is edited successfully, otherwise false.
        /// </returns>
        /// <param name="parentWindow">
        /// An IWin32Window interface that the user interface should use as the parent of the 
        /// modal dialog box it displays.
        /// </param>
        /// <param name="connections">
        /// A Connections collection that contains all the connections in the package.
        /// </param>
        /// <param name="connectionUIArg">
        /// A ConnectionManagerUIArgs struct. Not available in all versions of SQL Server.
        /// </param>
        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            IDtsClipboardService oClipboardService = null;
            // The designer may not offer a clipboard service; in that case the dialog is always
            // shown.
            oClipboardService = ((IDtsClipboardService)(this.mServiceProvider.GetService(typeof(IDtsClipboardService))));

            if (oClipboardService == null)
            {
                return EditConnection(parentWindow, connections);
            }
            else
            {
                // While a paste is in progress, the new connection manager is accepted as it is
                // and no dialog opens.
                if (oClipboardService.IsPasteActive)
                {
                    return true;
                }
                else
                {
                    return EditConnection(parentWindow, connections);
                }
            }
        }

        /// <summary>
        /// parentWindow and connections are not used, so the dialog opens without an owner window.
        /// </summary>
        private bool EditConnection(System.Windows.Forms.IWin32Window parentWindow, Connections connections)
        {
            var form = new SocialOAuthForm(this.mConnectionManager);
            // A closed WPF dialog returns false unless DialogResult was set, so Value always has a
            // value here. True comes only from SocialOAuthForm.Close, which sets DialogResult.
            // Cancel or the title bar close gives false.
            return form.ShowDialog().Value;
        }
    }
}
