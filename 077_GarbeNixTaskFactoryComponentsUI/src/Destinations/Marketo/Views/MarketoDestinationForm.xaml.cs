/*
 * Builds the editor window for a Marketo destination component. It loads its XAML markup, then
 * sets as data context a view model made from the component metadata, service provider, a dialog
 * service and the connection managers, and adds footer, header image and icon. The view model
 * closes the window through its RequestClose event. Setup errors are caught and shown as an
 * information message rather than thrown.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.Views {
    /// <summary>
    /// Interaktionslogik für MarketoDestinationForm.xaml
    /// </summary>
    public partial class MarketoDestinationForm : BaseWindow {
        private IDTSComponentMetaData100 _metaData;
        private ITfDialogService _dialogService;

        public MarketoDestinationForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider) {
            // Must run first: TfFooterControl and TfHeaderControl only exist once the markup is
            // loaded.
            InitComponent();

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-marketodestination";

            _metaData = metaData;

            try {
                var connMs = BuildConnectionManagersCollection(connections);
                _dialogService = new DialogService();
                
                var viewModel = new MarketoDestinationFormViewModel(metaData, serviceProvider, new DialogService(), connMs); ;
                // Lets the view model close the window without holding a reference to it.
                viewModel.RequestClose += Close;
                DataContext = viewModel;

                // The footer's view model is built around this window itself.
                TfFooterControl.DataContext = new FooterControlViewModel(this);

                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.MarketoDestination_50.png");

                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.MarketoDestination.ico");

            } catch (Exception ex) {
                // Steps after the one that threw are skipped, and the constructor still returns
                // normally.
                MessageHandler.ShowMessage(string.Format("An error occurred while loading the metadata for the Marketo destination. The error was '{0}'", ex.Message), "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void InitComponent() {
            // Guard flag, so a repeat call does not load the markup twice.
            if (_contentLoaded) {
                return;
            }
            _contentLoaded = true;
            // The assembly name in the URI is built with the version number from ControlsHelper,
            // so the markup resolves only from the assembly named with that version.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/destinations/marketo/views/marketodestinationform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
