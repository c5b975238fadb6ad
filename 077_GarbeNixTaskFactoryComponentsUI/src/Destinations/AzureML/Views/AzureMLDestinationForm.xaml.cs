/*
 * Code-behind for the Azure ML destination window. It loads its XAML, wraps the package
 * connections, creates the view model with a DialogService, binds it as the DataContext and closes
 * the window when the view model raises RequestClose. If any of this throws, for example the view
 * model's ArgumentNullException for null metadata, the error is shown and the window is still
 * constructed, without a DataContext if the view model itself failed.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.Views
{
    /// <summary>
    /// Interaction logic for AzureMLDestinationForm.xaml
    /// </summary>
    public partial class AzureMLDestinationForm : BaseWindow
    {
        public AzureMLDestinationForm(Connections connections, Variables variables, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitComponent();
            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-azuremldestination";

            try
            {
                List<ConnectionManagerWrapper> connectionManagerWrappers = BuildConnectionManagersCollection(connections);

                var viewModel = new AzureMLDestinationFormViewModel(metaData, serviceProvider, new DialogService(), connectionManagerWrappers);
                // Both Save and the Close command raise RequestClose, so either one closes this
                // window.
                viewModel.RequestClose += Close;
                DataContext = viewModel;
                TfFooterControl.DataContext = new FooterControlViewModel(this);

                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.AzureMLDestination_50.png");
                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.AzureMLDestination.ico");
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(string.Format("An error occurred while loading the metadata for the Azure Destination. The error was '{0}'", ex.Message), "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }

        private void InitComponent()
        {
            // The _contentLoaded flag makes loading run once per window, even if this method is
            // called again.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The assembly name in the resource path has ControlsHelper.GetVersionNumber()
            // appended, so the XAML must live in the assembly named that way.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/destinations/azureml/views/azuremldestinationform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
