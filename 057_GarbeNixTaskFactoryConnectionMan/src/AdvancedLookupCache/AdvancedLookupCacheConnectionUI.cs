/*
 * Serves as the SSIS designer's entry point for the advanced lookup cache connection manager. The
 * designer calls Initialize first to hand over the connection manager and service provider, then
 * calls New or Edit. Both open AdvancedLookupCacheConnectionView modally and return its dialog
 * result. New returns true without showing any dialog while the clipboard service reports an
 * active paste. AdvancedLookupCacheConnectionManagerUIArgs carries either a flag or a set of
 * upstream virtual input columns into that view.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using System.ComponentModel;


namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AdvancedLookupCacheConnectionUI : IDtsConnectionManagerUI
    {
        /// <summary>
        /// Set only by Initialize; New and EditConnection read these fields, so Initialize has to
        /// run before either of them.
        /// </summary>
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;

        /// <summary>
        /// Deletion shows no dialog and changes no state.
        /// </summary>
        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            return this.EditConnection(parentWindow, connections, connectionUIArg);
        }

        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
        {
            this.mConnectionManager = connectionManager;
            this.mServiceProvider = serviceProvider;
        }

        public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            // During a paste the editor is skipped and true is returned; if the clipboard service
            // is missing, control falls through to the normal dialog.
            IClipboardService clipboardService = this.mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
            if (clipboardService != null && clipboardService.IsPasteActive)
            {
                return true;
            }

            return this.EditConnection(parentWindow, connections, connectionUIArg);
        }

        private bool EditConnection(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
        {
            AdvancedLookupCacheConnectionView view = new AdvancedLookupCacheConnectionView(this.mConnectionManager, connectionUIArg);
            // ShowDialog returns a nullable bool and Value unwraps it; the view's Close sets that
            // result to true.
            return view.ShowDialog().Value;
        }
    }

    /// <summary>
    /// Each constructor fills only one field, so Columns is null when built with the flag, and
    /// OpenedFromComponent is false when built with columns.
    /// </summary>
    public class AdvancedLookupCacheConnectionManagerUIArgs : ConnectionManagerUIArgs
    {
        private Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 mColumns;
        private bool mOpenedFromComponent;

        public AdvancedLookupCacheConnectionManagerUIArgs(bool openedFromComponent)
        {
            this.mOpenedFromComponent = openedFromComponent;
        }

        public AdvancedLookupCacheConnectionManagerUIArgs(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 columns)
        {
            this.mColumns = columns;
        }

        public bool OpenedFromComponent
        {
            get { return this.mOpenedFromComponent; }
        }

        public Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 Columns
        {
            get { return this.mColumns; }
        }
    }    
}
