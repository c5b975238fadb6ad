/*
 * Edits the REST destination's component metadata in a window. The constructor wraps the metadata,
 * variables and connection managers for the view model. It passes SaveMetadata as the callback
 * that writes edits back. It also gives the endpoint, body and header editors one shared syntax
 * language that completes input column and variable names. A messenger subscription opens the
 * endpoint parameter editor whenever one is requested, and it is removed when the window closes.
 * Any failure while loading is shown in a message box, and the window still opens, only partly set
 * up.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.UI.Destinations.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Views;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using DialogResult = System.Nullable<bool>;
using ActiproSoftware.Windows.Controls.SyntaxEditor;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest.Views
{
    /// <summary>
    /// Interaction logic for RestDestinationForm.xaml
    /// </summary>
    public partial class RestDestinationForm
    {
        private readonly IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// The language is kept so that header cells created later by the grid reuse the same
        /// completion lists.
        /// </summary>
        private readonly RestSyntaxLanguage _rsl;

        public RestDestinationForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData,
            IServiceProvider serviceProvider)
        {
            // Loads the XAML markup before any named controls below are touched.
            InitComponent();

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-restdestination";

            _metaData = metaData;

            try
            {
                // Get Connection Managers
                List<ConnectionManagerWrapper> connectionManagerWrappers = BuildConnectionManagersCollection(connections);

                var componentMetaDataWrapper = new MetaDataWrapper(metaData);
                var variablesWrapper = new VariablesWrapper(variables);

                // The handler is registered against this window so that the Unregister call in
                // BaseWindow_Closing can remove it. While it is registered, each
                // GetEndpointParametersValueMessage opens a parameter editor.
                Messenger.Default.Register<GetEndpointParametersValueMessage>(this, OnGetParameterValuesMessage);

                var dialogService = new DialogService();
                var parameterDialogService = new ParametersDialogService();
                // SaveMetadata is passed as a delegate, so the view model decides when edits are
                // written back to _metaData.
                var viewModel = new RestDestinationFormViewModel(componentMetaDataWrapper, serviceProvider,
                    dialogService, connectionManagerWrappers, variablesWrapper, SaveMetadata, parameterDialogService);
                viewModel.RequestClose += Close;
                DataContext = viewModel;

                // The column and variable names are captured now; anything added later will not
                // appear in completion while this window is open.
                _rsl = new RestSyntaxLanguage(GetVirtualInputColumns(componentMetaDataWrapper),GetVariables(variablesWrapper));
                EndpointEditor.Document.Language = _rsl;
                PostBodyEditor.Document.Language = _rsl;

                TfFooterControl.DataContext = new FooterControlViewModel(this);
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.RestDestination_50.png");
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.RestDestination.ico"); ;
                
            }
            catch (Exception ex)
            {
                // Load errors are shown rather than thrown, so the constructor still finishes and
                // Edit can show the window.
                MessageHandler.ShowMessage(
                    string.Format(CultureInfo.InvariantCulture,
                        "An error occurred while loading the metadata for the rest destination. The error was '{0}'",
                        ex.Message),
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, null);
            }
        }


        private static List<string> GetVariables( VariablesWrapper variablesWrapper )
        {
            // Keeps only the variable names, in the wrapper's order; RestAutoCompleteProvider
            // sorts them later.
            return variablesWrapper.Variables.Select( variable => variable.Name ).ToList();
        }

        private static List<string> GetVirtualInputColumns(IMetaDataWrapper metaDataWrapper)
        {
            // Flattens every input's virtual columns into one name list, keeping duplicates. For
            // example, two inputs that each expose columns A and B give A, B, A, B.
            return metaDataWrapper.Inputs.SelectMany(input => input.VirtualInput.VirtualInputColumns, (input, column) => column.Name).ToList();
        }

        private void OnGetParameterValuesMessage( GetEndpointParametersValueMessage obj )
        {
            // The editor is opened with Show rather than ShowDialog, so this form stays usable
            // while the parameter editor is open.
            var editor = new RestApiParametersEditor( obj.Parameters, obj.Endpoint );
            editor.Show();
        }

        private void SaveMetadata( ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections )
        {
            // Writes back custom properties, then inputs, then the first input's error
            // disposition, then outputs, and finally the selected connection.
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);
            SaveInputs(_metaData, wrapper.Inputs);
            // Only the first input's error row disposition is copied, so both sides must have at
            // least one input or the indexing throws.
            _metaData.InputCollection[0].ErrorRowDisposition = wrapper.Inputs[0].ErrorRowDisposition;
            IList<Output> outputs = wrapper.Outputs;
            // A property cannot be passed by ref, so the outputs go through a local variable.
            SaveOutputs(_metaData, ref outputs);

            // Only the first selected wrapper is saved, under the "RestConnection" name. When none
            // is selected, the current connection assignment is not touched.
            var selectedConnection = connections.FirstOrDefault(x => x.IsSelected);
            if (selectedConnection != null)
                SaveConnectionManager(selectedConnection.Connection, "RestConnection", _metaData);
        }

        private void HeadersGridView_OnPreparedCellForEdit( object sender, GridViewPreparingCellForEditEventArgs e )
        {
            // Cells in the column at display index 1 hold a SyntaxEditor. Giving it the shared
            // language gives those cells the same completion as the endpoint editor. If the row
            // has no editor yet, nothing is done.
            if (e.Column.DisplayIndex == 1)
            {
                SyntaxEditor editor = e.Row.ChildrenOfType<SyntaxEditor>()?.FirstOrDefault();
                if (editor == null)
                    return;

                editor.Document.Language = _rsl;
            }
        }

        private void BaseWindow_Closing( object sender, System.ComponentModel.CancelEventArgs e )
        {
            // Unregistering stops this closed window from opening parameter editors for later
            // requests.
            Messenger.Default.Unregister<GetEndpointParametersValueMessage>(this, OnGetParameterValuesMessage);
        }

        private void InitComponent()
        {
            // The _contentLoaded flag keeps the XAML from loading twice for the same instance.
            if (_contentLoaded)
                return;
            _contentLoaded = true;

            // The assembly name includes the version number, so the resource URI is built at run
            // time to match it.
            Uri resourceLocater = new Uri(
                "/GarbeNix.TaskFactory.Components" + TFClasses.ControlsHelper.GetVersionNumber() + ".UI;component/destinations/rest/views/restdestinationform.xaml",
                UriKind.Relative);
            System.Windows.Application.LoadComponent( this, resourceLocater );
        }

    }
}
