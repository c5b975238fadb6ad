using System;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Destinations.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Destinations.Rest.Views;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest
{
    public class RestDestinationUI : IDtsComponentUI
    {
        private IDTSComponentMetaData100 _metaData;
        private IServiceProvider _serviceProvider;


        // Gives the UI an opportunity to execute any necessary cleanup code in response to the deletion of a dataflow component.
        public void Delete(System.Windows.Forms.IWin32Window parentWindow)
        {

        }


        // Runs the custom user interface for the destination adapter and opens the form.
        public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Variables variables, Connections connections) 
        {
            var restDestinationForm = new RestDestinationForm(connections, variables, _metaData, _serviceProvider);  //Create a new form
            // A WPF ShowDialog returns false unless the form sets its result to true, so only an
            // accepted form reports a change to the designer.
            return restDestinationForm.ShowDialog().Value;
        }


        // Invokes Help when the destination is not able to open its custom user interfaces.
        public void Help(System.Windows.Forms.IWin32Window parentWindow)
        {

        }


        // Initializes the class when the user interface is called.
        // param name="dtsComponentMetadata": the metadata of the component being edited.
        // param name="serviceProvider": serviceProvider is the interface to service providers for getting connections and variables.
        public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider)
        {
            // Edit passes these stored values straight to the form, so Initialize must run first.
            _metaData = dtsComponentMetadata;    
            _serviceProvider = serviceProvider;
        }


        // Gives the user interface an opportunity to execute code in response to the creation of a new descendent dataflow component instance.
        public void New(System.Windows.Forms.IWin32Window parentWindow)
        {

        }
    }
}
