using System;
using System.Windows.Forms;

using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;


namespace GarbeNix.TaskFactory.Components.UI.Transforms.Xml
{
    public class XmlGeneratorUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 metaData;
        private IServiceProvider mServiceProvider;


        // Gives the UI an opportunity to execute any necessary cleanup code in response to the deletion of a data flow component.
        public void Delete(IWin32Window parentWindow)
        {

        }


        // Runs the custom user interface for the XML generator transform and opens the form.
        public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
        {
            // The form gets whatever Initialize stored, so Initialize must run before Edit or
            // these arguments are null.
            XmlGeneratorForm form = new XmlGeneratorForm(connections, variables, metaData, mServiceProvider);

            // Only OK returns true, which tells the designer the component changed; any other
            // result, including closing the window, reports no change.
            if (form.ShowDialog(parentWindow) == DialogResult.OK)
            {
                return true;
            }

            return false;
        }


        // Invokes Help when the transform is not able to open its custom user interfaces.
        public void Help(IWin32Window parentWindow)
        {

        }


        // Initializes the class when the user interface is called.
        // param name="dtsComponentMetadata": the metadata of the component being edited.
        // param name="serviceProvider": serviceProvider is the interface to service providers for getting connections and variables.
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            metaData = dtsComponentMetadata;
            mServiceProvider = serviceProvider;
        }


        //Gives the user interface an opportunity to execute code in response to the creation of a new descendent data flow component instance.
        public void New(IWin32Window parentWindow)
        {

        }


    }
}
