/*
 * Code-behind for the parameter editor window. It builds the view model from the parameter names
 * and closes with a true dialog result when the view model asks to close. It also exposes the
 * edited rows as a dictionary for the caller to read after ShowDialog returns.
 */
using System.Collections.Generic;
using System.Linq;
using GarbeNix.TaskFactory.Components.UI.Destinations.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using System.Windows.Media;
using DialogResult = System.Nullable<bool>;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest.Views
{
    /// <summary>
    /// Interaction logic for ParametersEditor.xaml
    /// </summary>
    public partial class ParametersEditor
    {
        private readonly ParametersEditorViewModel _viewModel;

        public ParametersEditor(IList<string> parameters)
        {
            InitializeComponent();

            _viewModel = new ParametersEditorViewModel(parameters, new DialogService());
            // This subscription is the only path that sets DialogResult to true; without it the
            // window could only close unconfirmed.
            _viewModel.RequestClose += Close;
            DataContext = _viewModel;
                       
            try
            {
                // If loading the icon fails, the error is ignored and the window opens without it.
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.RestSource.ico"); ;
            }
            catch
            {
                // ignored
            }
            
        }

        protected void Close(object sender, System.EventArgs e)
        {
            // ShowParametersDialog checks this true result before it reads Parameters.
            DialogResult = true;
            Close();
        }

        public Dictionary<string, string> Parameters
        {
            // ToDictionary throws when two rows share a name, so duplicate names in the input list
            // fail here.
            get { return _viewModel.Parameters.ToDictionary(x => x.Name, x => x.Value); }
        }
    }
}
