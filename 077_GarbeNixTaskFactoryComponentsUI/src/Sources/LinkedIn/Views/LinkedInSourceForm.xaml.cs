/*
 * Code-behind for the LinkedIn source editor window. The constructor loads the XAML, wraps the
 * SSIS metadata, connections and variables, and reads a REST endpoint configuration whose file
 * path is kept in the registry. It then binds a view model to the window. SaveMetadata is handed
 * to the view model as a callback, and it writes custom properties, outputs and the selected
 * connection back into the metadata kept in _metaData.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.Win32;
using GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.ViewModels;
using System.Windows;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.Views
{
    public partial class LinkedInSourceForm
    {
        /// <summary>
        /// Target of SaveMetadata; it is set before the try block, so it holds the metadata even if
        /// the rest of the setup fails.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// Used by LoadConfiguration to report problems, so it must be assigned before
        /// LoadConfiguration runs.
        /// </summary>
        private ITfDialogService _dialogService;
        

        public LinkedInSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // Loading the XAML first creates the named controls TfFooterControl and
            // TfHeaderControl that are used further down.
            InitComponent();

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-LinkedInsource";
            _metaData = metaData;

            // A failure while wrapping the inputs, loading the configuration or building the view
            // model is only shown as a message, and the window still opens, possibly with no
            // DataContext.
            try
            {
                List<ConnectionManagerWrapper> connectionManagers = BuildConnectionManagersCollection(connections);
                var metaDataWrapper = new MetaDataWrapper(metaData);
                var variablesWrapper = new VariablesWrapper(variables);
                _dialogService = new DialogService();
                // Each path in LoadConfiguration returns a configuration object, at worst with an
                // empty endpoint list.
                var configuration = LoadConfiguration();

                var vm = new LinkedInSourceFormViewModel(metaDataWrapper, serviceProvider, new DialogService(), connectionManagers, configuration, variablesWrapper, SaveMetadata);
                // The view model closes the window itself by raising RequestClose.
                vm.RequestClose += Close;

                DataContext = vm;

                TfFooterControl.DataContext = new FooterControlViewModel(this);
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.LinkedInSource_50.png");
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.LinkedInSource.ico");
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(string.Format("An error occurred while loading the metadata for the LinkedIn source. The error was '{0}'", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, null);
            }
        }

        private void InitComponent()
        {
            // The _contentLoaded flag makes repeat calls do nothing, so the XAML is loaded at most
            // once for each instance.
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            // The assembly name has the value of GetVersionNumber between "Components" and ".UI",
            // so this URI must match the name of the built assembly.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/sources/linkedin/views/linkedinsourceform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        private IRestApiConfiguration LoadConfiguration()
        {
            try
            {
                // A missing key makes GetValue return null and a missing value returns the ""
                // default. Convert.ToString turns both into an empty string, so both cases reach
                // the check below.
                var location = Convert.ToString(Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory", "LinkedInConfigurationFile", ""));
                if (string.IsNullOrEmpty(location))
                {
                    _dialogService.ShowMessage("Could not locate the LinkedIn configuration file in the Registry under HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory. Please verify this setting exists", "Failed finding configuration location");
                    return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };
                }
                // A path that is set but points to no file falls through to the message after this
                // block.
                if (File.Exists(location))
                {
                    var configuration = new RestApiConfiguration();
                    configuration.LoadConfiguration(location);
                    return configuration;
                }

                _dialogService.ShowMessage(string.Format("Could not locate the LinkedIn configuration file that is supposed to located at '{0}'. Please verify this file exists.", location), "Failed loading configuration file");
                return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };
            }
            catch (Exception ex)
            {
                // Any exception, whether from registry access or from parsing the file, ends the
                // same way: a message and an empty endpoint list.
                _dialogService.ShowMessage(string.Format("Could not locate the LinkedIn configuration file. Error was '{0}'. You still need to enter the end point manually when the UI opens. ", ex.Message), "Failed loading configuration file");
                return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };
            }
        }

        private void SaveMetadata(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections)
        {
            // Custom properties are saved first, then outputs, then the connection.
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);
            // A property cannot be passed by ref, so the outputs are copied to a local. If
            // SaveOutputs reassigns it, wrapper.Outputs does not see the new list.
            IList<Output> outputs = wrapper.Outputs;
            SaveOutputs(_metaData, ref outputs);

            // Saving Connection Manager

            var selectedConnection = connections.FirstOrDefault(x => x.IsSelected);

            // Only the first selected connection is written, under the name
            // "SOCIALOAUTHCONNECTION". With none selected, nothing is written for connections.
            if (selectedConnection != null)
            {
                SaveConnectionManager(selectedConnection.Connection, "SOCIALOAUTHCONNECTION", _metaData);
            }
        }
    }
}
