using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop
{
    /// <summary>
    /// The class must be marked with [EditorBrowsable(EditorBrowsableState.Never)] to prevent other controls from seeing it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class HadoopConnectionUI : IDtsConnectionManagerUI
    {
        #region Member Variables
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;
        #endregion
        #region IDtsConnectionManagerUI Members
        /// <summary>
        /// Clean up anything that needs to go away once the connection is deleted.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Delete(IWin32Window parentWindow)
        {

        }
        /// <summary>
        /// Called when double clicking on the connection to Edit it. 
        /// </summary>
        /// <param name="parentWindow"></param>
        /// <param name="connections"></param>
        /// <param name="connectionUIArg"></param>
        /// <returns></returns>
        public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            //You can accept and initialize connectionUIArg to deside what databases will be shown to the user.
            //The filter values are DatabaseOperations, SelectedConnectionTypes, HelpTopic.

            return EditConnection(parentWindow, connections);
        }
        /// <summary>
        /// Called when the connection is first created.  Initialize member variables that you will need later.
        /// </summary>
        /// <param name="connectionManager"></param>
        /// <param name="serviceProvider"></param>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            // The stored connection manager and service provider are handed to every dialog opened
            // by Edit or New.
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }
        /// <summary>
        /// Called when the test is called for the first time to create the connection.
        /// </summary>
        /// <param name="parentWindow"></param>
        /// <param name="connections"></param>
        /// <param name="connectionUIArg"></param>
        /// <returns></returns>
        public bool New(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // During a paste the connection already carries its values, so creation succeeds
            // without showing the dialog.
            IClipboardService clipboardService = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            if (clipboardService != null)
            {
                if (clipboardService.IsPasteActive)
                {
                    return true;
                }
            }

            //You can accept and initialize connectionUIArg to deside what databases will be shown to the user.
            //The filter values are DatabaseOperations, SelectedConnectionTypes, HelpTopic.
            return EditConnection(parentWindow, connections);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Shared by Edit and New; the form receives the connection manager from Initialize.
        /// </summary>
        private bool EditConnection(System.Windows.Forms.IWin32Window parentWindow, Connections connections)
        {
            using (var frm = new HadoopConnectionForm())
            {
                frm.Initialize(mConnectionManager, mServiceProvider, connections);

                //Results is true if the user clicks OK and false otherwise.
                var results = frm.ShowDialog();
                // ShowDialog returns a nullable bool; Value throws if it comes back null.
                return results.Value;
            }
        }
        #endregion
    }
}
