/*
 * Connects the Facebook source to the SSIS designer through IDtsComponentUI. Initialize stores the
 * component metadata and service provider, and Edit later passes them, with the package
 * connections and variables, to a modal form. Edit therefore depends on Initialize having run
 * first. Delete, Help and New do nothing.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.Facebook
{
    #region Import Directives

    using Microsoft.SqlServer.Dts.Pipeline.Design;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;

    using GarbeNix.TaskFactory.Components.UI.Sources.Facebook;
    using GarbeNix.TaskFactory.Components.UI.Sources.Facebook.Views;

    using System;
    using System.Windows.Forms;

    #endregion


    public class FacebookSourceUI : IDtsComponentUI
    {
        #region Constants and Fields

        private IDTSComponentMetaData100 _metaData;

        private IServiceProvider _serviceProvider;

        #endregion


        #region Public Methods

        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var dialogView = new FacebookSourceForm(connections, variables, this._metaData, this._serviceProvider);
            // ShowDialog yields a nullable bool here, and Value unwraps it into the true or false
            // that Edit returns to the designer.
            return dialogView.ShowDialog().Value;
        }

        public void Help(IWin32Window parentWindow)
        {
        }

        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            this._metaData = dtsComponentMetadata;
            this._serviceProvider = serviceProvider;
        }

        public void New(IWin32Window parentWindow)
        {
        }

        #endregion
    }
}
