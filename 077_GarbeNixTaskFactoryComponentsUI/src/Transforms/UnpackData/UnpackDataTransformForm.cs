/*
 * Builds the editor window for an unpack-data pipeline component. The constructor wraps the
 * component metadata in a view model, makes it the data context, loads the versioned XAML layout,
 * and then fills in the header, footer and icon. Selection changes in the steps list are passed to
 * the view model. When the view model raises its close request, the window closes.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData
{
    /// <summary>
    /// Interaction logic for UnpackDataTransformForm.xaml
    /// </summary>
    public partial class UnpackDataTransformForm : BaseWindow
    {
        /// <summary>
        /// Unpack Data View Model that binds to View.
        /// </summary>
        private UnpackDataViewModel _viewModel;

        /// <summary>
        /// Handles click event for StepsListBox items
        /// </summary>
        /// <param name="sender">ListBox</param>
        /// <param name="e">EventArgs</param>
        private void StepsListBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // If the selected item is not a ListItem, the view model receives null.
            ListItem item = (sender as ListBox).SelectedItem as ListItem;

            _viewModel.StepChanged(item);
        }

        /// <summary>
        /// Loads the form's layout for the current version of the assembly.
        /// </summary>
        private void InitComponent()
        {
            // This flag makes repeated calls load the layout only once.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The assembly part of the pack URI includes the version string, so the XAML is
            // resolved from the assembly whose name matches that version.
            Uri layoutUri = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/unpackdata/views/unpackdatatransformform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, layoutUri);
        }

        /// <summary>
        /// Represents the main form to the componoent.
        /// </summary>
        /// <param name="connections"></param>
        /// <param name="variables"></param>
        /// <param name="metaData"></param>
        /// <param name="serviceProvider"></param>
        public UnpackDataTransformForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // The view model becomes the DataContext before the layout loads, so the loaded
            // bindings already have their source.
            _viewModel = new UnpackDataViewModel(metaData, new DialogService());
            this.DataContext = _viewModel;
            _viewModel.RequestClose += new EventHandler(Close);

            // A theme is set only when none exists, which keeps any application-wide theme; this
            // happens before loading so the controls pick it up.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Office_BlackTheme();
            }

            InitComponent();

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-unpacktransform";

            // This must follow InitComponent, because TfFooterControl is a named element that
            // exists only after the layout is loaded.
            this.TfFooterControl.DataContext = new FooterControlViewModel(this);

            // If the icon is missing or unreadable, the error is ignored and the window keeps its
            // default icon; the header image below has no such guard.
            try
            {
                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.UnpackColumns.ico");
            }
            catch (Exception)
            {
            }

            this.TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.UnpackColumns_50.png");
        }   
     
    }



}
