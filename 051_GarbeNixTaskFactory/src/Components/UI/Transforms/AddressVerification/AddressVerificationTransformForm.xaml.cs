/*
 * Builds the editing window for the address verification transform. The constructor creates a view
 * model from the component metadata and a new dialog service and makes it the window's data
 * context. It closes the window when the view model raises RequestClose, and it forwards each
 * selection in the steps list to the view model's StepChanged.
 */
using System;
using System.Windows.Controls;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.ViewModels;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification
{
    /// <summary>
    /// Interaction logic for AddressVerificationTransformForm.xaml
    /// </summary>
    public partial class AddressVerificationTransformForm
    {
        private AddressVerificationViewModel _viewModel;

        public AddressVerificationTransformForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData,IServiceProvider serviceProvider)
        {
            _viewModel = new AddressVerificationViewModel(metaData, new DialogService());
            DataContext = _viewModel;

            // The view model closes the dialog through this event and never holds a reference to
            // the window.
            _viewModel.RequestClose += Close;

            // Sets a theme only when none exists, so a theme that is already set for the
            // application is kept.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Office_BlackTheme();
            }
            

            // The named footer and header controls exist only after this call, so the code below
            // must come after it.
            InitializeComponent();
            this.ComponentLevel = ComponentLevelEnum.Full;
            this.HelpId = "taskfactory-help-addressverificationtransform";
            TfFooterControl.DataContext = new FooterControlViewModel(this);
            // If an icon or image fails to load, the exception is swallowed and the window still
            // opens, just without that picture.
            try
            {
                Icon = ControlsHelper.GetIconFromResources(@"GarbeNix.TaskFactory.AddressVerification.UI.Resources.AddressVerification.ico");
            }
            catch (Exception)
            {
            }

            try
            {
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources(@"GarbeNix.TaskFactory.AddressVerification.UI.Resources.AddressVerification_50.png");
            }
            catch (Exception)
            {
            }
        }

        private void StepsListBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // A selected item that is not a ListItem reaches StepChanged as null.
            var selectedItem = (sender as ListBox).SelectedItem as ListItem;

            _viewModel.StepChanged(selectedItem);
        }
    }
}
