/*
 * Code-behind for the Azure ML source editor window: it loads its XAML, builds an
 * AzureMLSourceFormViewModel from the SSIS connections and component metadata, binds it as
 * DataContext and closes when the view model raises RequestClose. Header and footer controls and
 * the window icon come from embedded resources.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.AzureML.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.Sources.AzureML.Views
{
    /// <summary>
    /// Interaction logic for AzureMLSourceForm.xaml
    /// </summary>
    public partial class AzureMLSourceForm
    {
        #region Fields

        /// <summary>
        /// Stays null if construction fails, in which case the window still opens with nothing
        /// bound.
        /// </summary>
        AzureMLSourceFormViewModel _viewModel;

        #endregion

        #region Constructor

        public AzureMLSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // The XAML has to be loaded before the named controls used below can be accessed.
            InitComponent();

            ComponentLevel = ComponentLevelEnum.Professional;

           // Set the help id for this component.
            HelpId = "taskfactory-help-azuremlsource";

            try
            {
                var connectionManagers = BuildConnectionManagersCollection(connections);
                _viewModel = new AzureMLSourceFormViewModel(metaData, serviceProvider, new DialogService(), connectionManagers);
                // Lets the view model's Save and Close close this window.
                _viewModel.RequestClose += Close;
                DataContext = _viewModel;

                TfFooterControl.DataContext = new FooterControlViewModel(this);

                // needed to load the header image
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.AzureMLSource_50.png");
                //needed to load the form icon
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.AzureMLSource.ico");
            }
            catch (Exception ex)
            {
                // Construction errors are reported in a message box instead of being thrown, so
                // the editor window can still be shown.
                MessageHandler.ShowMessage(string.Format("An error occurred while loading the metadata for the Azure Source. The error was '{0}'", ex.Message), "Information", MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// A click on the column header toggles all output columns through the view model.
        /// </summary>
        private void Header_OnClick(object sender, RoutedEventArgs e)
        {
            _viewModel.CheckUnCheckAll();
        }

        #endregion

        #region Initialize Component Functions

        /// <summary>
        /// Hides the base member of the same name and loads the XAML manually, with a guard against
        /// loading it twice.
        /// </summary>
        private new void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name in the component URI includes the version number from
            // ControlsHelper, so the URI matches the versioned assembly name.
            String resourceLocater = String.Format("/GarbeNix.TaskFactory.Components{0}.UI;component/sources/azureml/views/azuremlsourceform.xaml", ControlsHelper.GetVersionNumber());
            System.Uri resourceLocater1 = new System.Uri(resourceLocater, System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater1);
        }

        #endregion
    }
}
