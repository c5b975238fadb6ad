using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.FactTable
{
    /// <summary>
    /// SSIS design-time entry point for the Fact Table destination; the designer calls Initialize before Edit, which supplies the
    /// metadata and service provider the form needs.
    /// </summary>
    public class FactTableDestinationUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var ui = new FactTableDestinationForm(connections, variables, _metaData, _serviceProvider);
            return ui.ShowDialog(parentWindow) == DialogResult.OK;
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
}
