/*
 * Builds the Marketo source editor window. The constructor loads the XAML, reads the endpoint
 * configuration from a file named in the registry, and hands it with the wrapped metadata,
 * connections and variables to a view model. It also passes SaveMetadata as a callback, which
 * later writes the view model's properties, outputs and selected connection back to the component
 * metadata. Any failure during setup is shown as a message, and the window is still created.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.Win32;
using GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Models;
using GarbeNix.TaskFactory.Components.UI.Sources.Marketo.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Views
{
    public partial class MarketoSourceForm
    {
        private IDTSComponentMetaData100 _metaData;
        private ITfDialogService _dialogService;

        #region Constructors

        public MarketoSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // InitComponent runs first so the named XAML elements used below, such as
            // TfFooterControl and TfHeaderControl, are loaded before they are touched.
            InitComponent();
            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-marketosource";

            _metaData = metaData;

            try
            {
                var connectionManagers = BuildConnectionManagersCollection(connections);
                var metaDataWrapper = new MetaDataWrapper(metaData);
                var vars = new VariablesWrapper(variables);
                // This must be assigned before LoadConfiguration on the next line, because that
                // method reports problems through _dialogService.
                _dialogService = new DialogService();
                var config = LoadConfiguration();
                var vm = new MarketoSourceFormViewModel(metaDataWrapper, serviceProvider, new DialogService(), connectionManagers, config, vars, SaveMetadata);
                // Closing the view model closes this window, which ends ShowDialog in the caller.
                vm.RequestClose += Close;
                DataContext = vm;
                TfFooterControl.DataContext = new FooterControlViewModel(this);
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.MarketoSource_50.png");
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.MarketoSource.ico");
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(string.Format("An error occurred while loading the metadata for the Marketo source. The error was '{0}'", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Each failure path still returns a configuration with an empty endpoint list, so the form
        /// opens with no predefined endpoints.
        /// </summary>
        private IRestApiConfiguration LoadConfiguration()
        {
            try
            {
                // If the key is missing, Registry.GetValue returns null and ToString throws, so
                // the catch block runs. If the key exists but has no such value, the default ""
                // leads to the first branch.
                var location = Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory", "MarketoConfigurationFile", "").ToString();

                if (string.IsNullOrEmpty(location))
                {
                    _dialogService.ShowMessage("Could not locate the Marketo configuration file in the Registry under HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory. Please verify this setting exists",
                        "Failed finding configuration location");

                    return new MarketoRestApiConfiguration()
                    {
                        EndPoints = new List<IRestApiEndPoint>()
                    };
                }

                if (File.Exists(location))
                {
                    var configuration = new MarketoRestApiConfiguration();
                    configuration.LoadConfiguration(location);

                    return configuration;
                }

                _dialogService.ShowMessage(string.Format("Could not locate the Marketo configuration file that is supposed to located at '{0}'. Please verify this file exists.", location),
                    "Failed loading configuration file");

                return new MarketoRestApiConfiguration()
                {
                    EndPoints = new List<IRestApiEndPoint>()
                };
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format("Could not locate the Marketo configuration file. Error was '{0}'. You still need to enter the end point manually when the UI opens. ", exception.Message),
                    "Failed loading configuration file");

                // This fallback is the general RestApiConfiguration rather than the Marketo type
                // used on the other paths.
                return new RestApiConfiguration()
                {
                    EndPoints = new List<IRestApiEndPoint>()
                };
            }

        }

        #endregion

        #region Save Meta Data

        /// <summary>
        /// This callback is invoked by the view model. Custom properties and outputs are always
        /// written. The connection reference is written only when one entry is flagged IsSelected,
        /// and the first such entry wins; with none selected, the stored connection is left
        /// unchanged.
        /// </summary>
        private void SaveMetadata(ref IMetaDataWrapper wrapper, IEnumerable<GarbeNix.TaskFactory.ConnectionManagerWrapper> connections)
        {
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);
            var outputs = wrapper.Outputs;
            SaveOutputs(_metaData, ref outputs);

            var connection = connections.FirstOrDefault(x => x.IsSelected);

            if (connection != null)
            {
                SaveConnectionManager(connection.Connection, "MarketoConnection", _metaData);
            }

        }

        #endregion

        private void InitComponent()
        {
            // The _contentLoaded guard makes repeated calls harmless, so the XAML is loaded only
            // once per window.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name includes the version number from ControlsHelper, so the resource
            // path must match the name of the loaded UI assembly.
            System.Uri resourceLocater = new System.Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/sources/marketo/views/marketosourceform.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }
    }
}
