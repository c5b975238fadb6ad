#region Namespaces

using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;

#endregion

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SharepointDocuments
{
    /// <summary>
    /// SharepointDocumentsConnectionUI
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SharepointDocumentsConnectionUI : IDtsConnectionManagerUI
    {
        #region Fields

        /// <summary>
        /// Both are set only by Initialize, which must run before New or Edit.
        /// </summary>
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        #endregion

        #region IDtsConnectionManagerUI Members

        /// <summary>
        /// Delete
        /// </summary>
        public void Delete(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Edit
        /// </summary>
        /// <remarks>
        /// Edit an existing Connection
        /// </remarks>
        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            //local function to show the designform
            return EditConnection(parentWindow, connections);
        }

        /// <summary>
        /// Initialize
        /// </summary>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            mConnectionManager = connectionManager;
            mServiceProvider = serviceProvider;
        }

        /// <summary>
        /// New
        /// </summary>
        /// <remarks>
        /// Create a new Add a new Connection
        /// Called when Add -> New Connection is clicked
        /// </remarks>
        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // Throws NullReferenceException if Initialize was not called. If the clipboard service
            // is missing, the dialog is shown as usual.
            var cbs = mServiceProvider.GetService(typeof (IClipboardService)) as IClipboardService;

            // A pasted connection is accepted as is, without opening the form.
            if (cbs != null && cbs.IsPasteActive)
            {
                // We are in paste mode so skip showing the UI
                return true;
            }

            //local function to show the designform
            return EditConnection(parentWindow, connections);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// EditConnection
        /// </summary>
        private bool EditConnection(IWin32Window parentWindow, Connections connections)
        {
            // Create the form
            using (var designForm = new SharepointDocumentsConnectionForm())
            {
                // Returns true only when the form closes with OK. The using block disposes the
                // form either way.
                designForm.Initialize(mConnectionManager, mServiceProvider, connections);
                return designForm.ShowDialog(parentWindow) == DialogResult.OK;
            }
        }

        #endregion
    }
}
