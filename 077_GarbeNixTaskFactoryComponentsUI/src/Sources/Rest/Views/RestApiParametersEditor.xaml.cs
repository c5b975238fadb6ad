/*
 * Window that hosts RestApiParametersEditorViewModel in either configuration or endpoint mode, one
 * constructor for each of the view model's constructors, and closes itself when the view model
 * raises RequestClose after OK.
 */
using System.Collections.Generic;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest.Views
{
    /// <summary>
    /// Interaction logic for RestApiParametersEditor.xaml
    /// </summary>
    public partial class RestApiParametersEditor : BaseWindow
    {
        public RestApiParametersEditor(RestConnectionConfiguration configuration)
        {
            InitializeComponent();
            var viewModel = new RestApiParametersEditorViewModel(configuration, new DialogService());
            // Ties the view model's close request to this window, so OK both sends the message and
            // closes the editor.
            viewModel.RequestClose += (sender, e) => Close();
            DataContext = viewModel;
            // Failures while loading the icon are swallowed, so the editor still opens without an
            // icon.
            try
            {
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.RestSource.ico");
            }
            catch
            { }
        }

        public RestApiParametersEditor( IList<RestApiParameterWithValue> parameters, IRestApiEndPoint endpoint )
        {
            InitializeComponent();
            var viewModel = new RestApiParametersEditorViewModel(parameters, endpoint, new DialogService());
            viewModel.RequestClose += (sender, e) => Close();
            DataContext = viewModel;
            Icon =
                   ControlsHelper.GetIconFromResources(
                       "GarbeNix.TaskFactory.Components.UI.Resources.RestSource.ico");
        }
    }
}
