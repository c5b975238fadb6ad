using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

using System.ComponentModel;
using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Hadoop
{
    /// <summary>
    /// This class is the Designer for the Hadoop Source
    /// </summary>
    public class HadoopSourceUI : IDtsComponentUI
    {
        /// <summary>
        /// Set by Initialize, which the designer calls before Edit; Edit passes these to the form
        /// as they stand.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        /// <summary>
        /// This Method points to the designer
        /// </summary>
        /// <param name="parentWindow"></param>
        /// <param name="variables"></param>
        /// <param name="connections"></param>
        /// <returns></returns>
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var form = new HadoopSourceForm(connections, variables, _metaData, _serviceProvider);
            var result = form.ShowDialog();

            // ShowDialog returns a nullable bool, so a window closed without a DialogResult (null)
            // counts as no change, the same as false.
            return result == true;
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
        /// This method is mandatory, but we don't use it for this component.
        /// </summary>
        /// <param name="parentWindow"></param>
        public void New(IWin32Window parentWindow)
        {

        }
    }
}
