/*
 * Connects the Integration Services designer to the Hadoop connection editor, and EditorBrowsable
 * hides it from IntelliSense. Initialize stores the connection manager and service provider that
 * New and Edit later need. Both open HadoopConnectionForm and return its dialog result, except
 * that New returns true without a dialog during a paste. The form is given its context through its
 * own Initialize call, including the connections collection, and is disposed after use.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop
{
    using System;
    using System.Windows.Forms;
    using System.ComponentModel;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using Microsoft.SqlServer.IntegrationServices.Designer.Model;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop.Views;
    

/// <summary>
/// A UI class for editing Hadoop connection managers.
/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class HadoopConnectionUI : IDtsConnectionManagerUI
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

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            IClipboardService clipboardService = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            // A paste in progress is accepted without opening the editor.
            if ((clipboardService != null && clipboardService.IsPasteActive))
                return true;

            return EditConnection(parentWindow, connections);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            var login = new HadoopConnectionForm();

            try
            {
                // The form receives the connection manager, service provider and connections
                // through Initialize before it is shown, not through its constructor.
                login.Initialize(mConnectionManager, mServiceProvider, connections);
                var loginSuccesful = login.ShowDialog();
                return loginSuccesful.Value;
            }
            finally
            {
                // The finally block disposes the form whether the dialog returns or throws.
                login.Dispose();
            }
        }
    }
}
