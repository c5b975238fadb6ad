/*
 * Connects the SSIS designer to the Dynamics destination editor. Initialize stores the component
 * metadata and service provider, and Edit passes them, along with the package connections and
 * variables, to a DynamicsDestinationForm shown modally over the designer's window. Delete, Help
 * and New do nothing.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination
{
    public class DynamicsDestinationUI : IDtsComponentUI
    {
        IDTSComponentMetaData100 metaData;
        System.IServiceProvider mServiceProvider;

        public void Delete(IWin32Window parentWindow)
        {
            
        }

        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            DynamicsDestinationForm dForm = new DynamicsDestinationForm(connections, variables, metaData, mServiceProvider);

            // Only an OK result counts as accepted; any other dialog result, such as Cancel,
            // returns false.
            if (dForm.ShowDialog(parentWindow) == DialogResult.OK)
            {
                return true;
            }

            return false;
        }

        public void Help(IWin32Window parentWindow)
        {
            
        }

        public void Initialize(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            metaData = dtsComponentMetadata;
            mServiceProvider = serviceProvider;
        }

        public void New(IWin32Window parentWindow)
        {
            
        }
    }
}
