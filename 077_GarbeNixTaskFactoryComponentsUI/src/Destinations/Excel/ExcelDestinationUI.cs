using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Destinations.Excel.Views;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel
{
    /// <summary>
    /// SSIS design-time entry point for the Excel destination; the designer calls Initialize before Edit, which supplies the
    /// metadata and service provider the window needs.
    /// </summary>
    public class ExcelDestinationUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        public void Delete(IWin32Window parentWindow)
        {
        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            var ui = new ExcelDestinationView(connections, variables, _metaData, _serviceProvider);
            return ui.ShowDialog() == true;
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
