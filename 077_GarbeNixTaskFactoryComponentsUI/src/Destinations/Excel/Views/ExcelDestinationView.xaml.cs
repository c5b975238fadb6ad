/*
 * Sets up the Excel destination editor window. It loads the XAML first, then builds the view model
 * from the component metadata, service provider, a new dialog service and the connection managers
 * built from the connections. The window becomes the view model's data context, and the view
 * model's close request closes it. Icons come from embedded resources. The property grid gets a
 * combo box editor for the column mapping property.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;


namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel.Views
{
    /// <summary>
    /// Interaction logic for ExcelDestinationView.xaml
    /// </summary>
    public partial class ExcelDestinationView : BaseWindow
    {
        ExcelDestinationViewModel _viewModel;

        public ExcelDestinationView(Connections connections, Variables variables, 
            IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // The XAML must load before TfFooterControl and TfHeaderControl are used below.
            InitComponent();
            var dialogService = new DialogService();
            _viewModel = new ExcelDestinationViewModel(metaData, serviceProvider, dialogService, BuildConnectionManagersCollection(connections));
            // Lets the view model close the window without holding a reference to it.
            _viewModel.RequestClose += Close;
            DataContext = _viewModel;

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "excelsource";

            TfFooterControl.DataContext = new FooterControlViewModel(this);


             // A failed icon load is ignored, so the window opens with its default icon.
             try
            {
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.ExcelDestination.ico");
            }
            catch (Exception) { }
           
             try
            {
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.ExcelDestination_50.png");
            }
            catch (Exception) { }
        }

        private void RadPropertyGrid_OnAutoGeneratingPropertyDefinition(object sender, Telerik.Windows.Controls.Data.PropertyGrid.AutoGeneratingPropertyDefinitionEventArgs e)
        {
            // The match is on the exact display name, so only the mapping property gets the combo
            // box template; every other property keeps its generated editor.
            if (e.PropertyDefinition.DisplayName == "Excel Column Mapping")
            {
                var compboTemplate = (DataTemplate)Resources["TemplateComboBoxTemplate"];
                e.PropertyDefinition.EditorTemplate = compboTemplate;
            }
        }



        private void InitComponent()
        {
            // Guard so the XAML is loaded at most once per window instance.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name in this URI includes the value from GetVersionNumber, so it must
            // equal the name of the built UI assembly or loading fails.
            Uri resourceLocater = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/destinations/excel/views/exceldestinationview.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }
    }
}
