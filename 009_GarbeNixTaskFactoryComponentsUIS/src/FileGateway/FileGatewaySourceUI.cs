using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway
{
    /// <summary>
    /// This class is the Designer for the FileGateway Source
    /// </summary>
    public class FileGatewaySourceUI : IDtsComponentUI
    {
        /// <summary>
        /// Set by Initialize, which the designer calls before Edit.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        /// <summary>
        /// This mehtod points to the designer
        /// </summary>
        /// <param name="parentWindow"></param>
        /// <param name="variables"></param>
        /// <param name="connections"></param>
        /// <returns></returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var form = new Views.FileGatewaySourceView(connections, variables, _metaData, _serviceProvider);
            var result = form.ShowDialog();

            // A null DialogResult (closed without OK) is treated like false, so the designer sees
            // no change.
            return result == true;
        }

        /// <summary>
        /// This method is mandatory, but we don't use it for this component.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Delete(IWin32Window parentWindow)
        {

        }

        /// <summary>
        /// This method is mandatory, but we don't use it for this component.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void Help(IWin32Window parentWindow)
        {

        }

        /// <summary>
        /// Initializes the Designer
        /// </summary>
        /// <param name="dtsComponentMetadata"></param>
        /// <param name="serviceProvider"></param>
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        /// <summary>
        /// This method is mandatory, but we don't use it for this component.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void New(IWin32Window parentWindow)
        {

        }
    }
}
