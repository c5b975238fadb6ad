/*
 * Connects the SSIS designer to the Azure ML destination editor. Initialize stores the component
 * metadata and service provider, and Edit later passes both, along with the package connections
 * and variables, to a modal AzureMLDestinationForm. Delete, Help and New do nothing.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.Views;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.AzureML
{
    public class AzureMLDestinationUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;

        public void Delete(IWin32Window parentWindow)
        {

        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            AzureMLDestinationForm form = new AzureMLDestinationForm(connections,variables , _metaData, _serviceProvider);
            
            // ShowDialog returns a nullable bool, and Value unwraps it into the accepted or
            // cancelled result the designer receives.
            return form.ShowDialog().Value;
        }

        public void Help(IWin32Window parentWindow)
        {

        }

        public void Initialize(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            _metaData = dtsComponentMetadata;
            _serviceProvider = serviceProvider;
        }

        public void New(IWin32Window parentWindow)
        {

        }
    }
}
