/*
 * Builds the parameter editor window around a view model that is created from either a whole
 * connection configuration or a parameter list plus an endpoint. In both constructors the view
 * model's RequestClose event closes the window, so the view model decides when editing ends.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Models;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views
{
    /// <summary>
    /// Interaction logic for RestApiParametersEditor.xaml
    /// </summary>
    public partial class RestApiParametersEditor: BaseWindow
    {
        public RestApiParametersEditor(RestConnectionConfiguration configuration)
        {
            this.InitializeComponent();

            // The view model gets its own DialogService, so any messages it shows are owned by
            // this editor.
            var viewModel = new RestApiParametersEditorViewModel(configuration, new DialogService());
            viewModel.RequestClose += (sender, e) => this.Close();
            DataContext = viewModel;
        }

        public RestApiParametersEditor(IList<RestApiParameterWithValue> parameters,
            IRestApiEndPoint endpoint)
        {
            this.InitializeComponent();

            var viewModel = new RestApiParametersEditorViewModel(parameters, endpoint, new DialogService());
            viewModel.RequestClose += (sender, e) => this.Close();
            DataContext = viewModel;
        }

    }
}
