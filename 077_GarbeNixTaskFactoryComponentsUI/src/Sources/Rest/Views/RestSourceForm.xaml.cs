/*
 * Design-time window for the REST source component. The constructor loads the XAML, wraps the
 * metadata, connections and variables, and builds RestSourceFormViewModel, passing SaveMetadata as
 * the callback that writes edits back to the component metadata. While open, the form listens on
 * the default Messenger for endpoint-parameter requests and opens a RestApiParametersEditor for
 * each one. A routed SelectionChanged handler carries data-type choices made in the columns grid
 * back to the view model.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.DataTransformationServices.Controls;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Models;
using Telerik.Windows.Controls;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using Selector = System.Windows.Controls.Primitives.Selector;
using SelectionChangedEventArgs = System.Windows.Controls.SelectionChangedEventArgs;
using SelectionChangedEventHandler = System.Windows.Controls.SelectionChangedEventHandler;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest.Views
{
    /// <summary>
    ///     Interaction logic for RestSourceForm.xaml
    /// </summary>
    public partial class RestSourceForm
    {
        /// <summary>
        /// Target of SaveMetadata; the view model only receives it wrapped in a MetaDataWrapper.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;
        private ITfDialogService _dialogService;
        private RestSourceFormViewModel _viewModel;

        public RestSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData,
                              IServiceProvider serviceProvider)
        {
            InitComponent();
            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-restsource";

            _metaData = metaData;

            try
            {
                var connectionManagerWrappers = BuildConnectionManagersCollection(connections);
                var wrapper = new MetaDataWrapper(metaData);
                var variablesWrapper = new VariablesWrapper(variables);

                // Registered with this window as recipient; BaseWindow_Closing unregisters it so a
                // closed form stops receiving these messages.
                Messenger.Default.Register<GetEndpointParametersValueMessage>(this, OnGetParameterValuesMessage);
                
                _dialogService = new DialogService();
                _viewModel = new RestSourceFormViewModel(wrapper, serviceProvider,
                                                                               new DialogService(),
                                                                               connectionManagerWrappers,
                                                                               variablesWrapper,
                                                                               new RestSourceFormViewModel.SaveMetaData(SaveMetadata));
                
                _viewModel.RequestClose += Close;

                DataContext = _viewModel;

                // Required due to the nature of WPF components wrapping Windows.Forms and vice-versa.
                AddHandler(Selector.SelectionChangedEvent, new SelectionChangedEventHandler(OnSelectionChanged));

                TfFooterControl.DataContext = new FooterControlViewModel(this);
                TfHeaderControl.HeaderImageSource = 
                    ControlsHelper.GetImageFromResources(
                        "GarbeNix.TaskFactory.Components.UI.Resources.RestSource_50.png");

                Icon =
                    ControlsHelper.GetIconFromResources(
                        "GarbeNix.TaskFactory.Components.UI.Resources.RestSource.ico");
            }
            catch (Exception ex)
            {
                // A failure while building the wrappers or view model is reported as a message,
                // and the window is still constructed, possibly without a DataContext.
                MessageHandler.ShowMessage(
                    string.Format(
                        "An error occurred while loading the metadata for the rest source. The error was '{0}'",
                        ex.Message), "Information", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Opens the editor modelessly with Show, so the form stays usable; the editor reports its
        /// values through its own Messenger message, not a return value.
        /// </summary>
        private void OnGetParameterValuesMessage(GetEndpointParametersValueMessage obj)
        {
            var editor = new RestApiParametersEditor(obj.Parameters, obj.Endpoint);
            editor.Show();
        }

        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged bubbles up from every selector inside the window, so only events
            // whose source is the grid named ColumnsGridView are handled.
            var source = e.Source as RadGridView;

            if (source != null && source.Name == "ColumnsGridView")
            {
                var selectedColumn = ColumnsGridView.SelectedItem as OutputColumn;

                if (selectedColumn == null)
                {
                    return;
                }
                // Requiring both an added and a removed item skips selections where nothing was
                // replaced; only a switch from one value to another changes the column's type.
                if (e.AddedItems.Count > 0 && e.RemovedItems.Count > 0)
                {
                    // The added item is read as a ListItem whose Value is a DataType; it is
                    // written to the column, which is then passed to the view model.
                    var selectedDataType = ((ListItem)e.AddedItems[0]).Value;
                    selectedColumn.DataType = ((DataType)selectedDataType);
                    _viewModel.SetOutputColumnDataType(selectedColumn);
                }
            }
        }

        /// <summary>
        /// Called back by the view model: custom properties, then outputs, then the connection are
        /// written to the component metadata.
        /// </summary>
        private void SaveMetadata(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections)
        {
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);

            // Copied to a local because a property cannot be passed by ref.
            var outputs = wrapper.Outputs;

            SaveOutputs(_metaData, ref outputs);

            // Only the first connection flagged IsSelected is saved, under the name
            // RestConnection; when none is selected, this method leaves the connection assignment
            // untouched.
            var selectedConnection = connections.FirstOrDefault(x => x.IsSelected);

            if (selectedConnection != null)
            {
                SaveConnectionManager(selectedConnection.Connection, "RestConnection", _metaData);
            }
        }

        private void InitComponent()
        {
            // Guard so the XAML is loaded only once, even if this runs again.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;

            // With a version number of "140" this resolves to
            // "/GarbeNix.TaskFactory.Components140.UI;component/sources/rest/views/restsourceform.xaml".
            var resourceLocator =
                new Uri(
                    "/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() +
                    ".UI;component/sources/rest/views/restsourceform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        private void BaseWindow_Closing(object sender, CancelEventArgs e)
        {
            Messenger.Default.Unregister<GetEndpointParametersValueMessage>(this, OnGetParameterValuesMessage);
        }
    }
}
