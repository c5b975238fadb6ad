/*
 * Provides the design-time editor for the Marketo source: the designer passes the component
 * metadata and service provider to Initialize, which stores them, and Edit later opens a
 * MarketoSourceForm built from them along with the current connections and variables. Delete, Help
 * and New do nothing.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Views;


namespace GarbeNix.TaskFactory.Components.UI.Sources.Marketo
{
    public class MarketoSourceUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        #region public functions
        public void Delete(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Initialize must run before this, or the form receives null metadata and a null service
        /// provider; the dialog result becomes the return value.
        /// </summary>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var form = new MarketoSourceForm(connections, variables, _metaData, _serviceProvider);

            return form.ShowDialog().Value;
        }

        public void Help(IWin32Window parentWindow)
        {
        }

        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        public void New(IWin32Window parentWindow)
        {
        }
    }
    #endregion
}
