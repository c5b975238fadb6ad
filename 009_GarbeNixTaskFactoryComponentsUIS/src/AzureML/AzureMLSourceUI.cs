using System;
using System.Windows.Forms;
using Microsoft.DataTransformationServices.Design;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using GarbeNix.TaskFactory.Components.UI.Sources.AzureML.Views;

namespace GarbeNix.TaskFactory.Components.UI.Sources.AzureML
{
    /// <summary>
    /// Design-time editor for the Azure ML source. It keeps what Initialize passes until Edit opens
    /// the WPF form.
    /// </summary>
    public class AzureMLSourceUI : IDtsComponentUI
    {
        IDTSComponentMetaData100 _metaData;
        IServiceProvider _serviceProvider;

        #region Implementation of IDtsComponentUI

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Delete(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Shows the editor dialog window in Visual Studio.
        /// </summary>
        /// <param name="parentWindow">The parent window object.</param>
        /// <param name="variables">The SSIS variables object.</param>
        /// <param name="connections">The SSIS connections object.</param>
        /// <returns>Returns true or false as to whether the user OK'd any changes made.</returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            // The form is a WPF window, so its ShowDialog result is a nullable bool rather than a
            // DialogResult.
            var frm = new AzureMLSourceForm(connections, variables, _metaData, _serviceProvider);
            return frm.ShowDialog().Value;
        }

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Help(IWin32Window parentWindow)
        {
        }

        /// <summary>
        /// Initialize the editor.
        /// </summary>
        /// <param name="dtsComponentMetadata">The component metadata.</param>
        /// <param name="serviceProvider">The service provider object.</param>
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            // Stored here because Edit receives only the window, variables and connections.
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        /// <summary>
        /// This method does nothing.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void New(IWin32Window parentWindow)
        {
        }

        #endregion
    }
}
