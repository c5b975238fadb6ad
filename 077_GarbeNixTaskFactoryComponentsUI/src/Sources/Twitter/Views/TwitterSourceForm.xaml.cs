/*
 * Builds the editor window for a Twitter source component in an SSIS data flow. The constructor
 * loads the XAML, wraps the connections, variables and component metadata, and reads an endpoint
 * configuration. It passes all of these to a view model, which becomes the DataContext. The view
 * model also receives SaveMetadata as a callback, so committing changes writes custom properties,
 * outputs and the selected connection back to the stored metadata object. Configuration problems
 * produce a message and an empty endpoint list rather than an exception. Other setup failures are
 * shown in a message box and the form is still constructed.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Twitter.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Models;
using ConnectionManagerWrapper = GarbeNix.TaskFactory.ConnectionManagerWrapper;
using System.IO;
using Microsoft.Win32;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Sources.Twitter.Views
{
    /// <summary>
    ///     Interaction logic for TwitterSourceForm.xaml
    /// </summary>
    public partial class TwitterSourceForm
    {
        /// <summary>
        /// Kept so that SaveMetadata, invoked later by the view model, writes to the same component
        /// metadata the form was opened with.
        /// </summary>
        private IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// Must be assigned before LoadConfiguration runs, because that method reports every
        /// failure through it; the view model gets its own separate DialogService instance.
        /// </summary>
        private ITfDialogService _dialogService;
        public TwitterSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData,
            IServiceProvider serviceProvider)
        {
            // Runs before the try block so the named header and footer controls exist when they
            // are configured below.
            InitComponent();
            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-twittersource";
            _metaData = metaData;


            try
            {
                var connectionManagers = BuildConnectionManagersCollection(connections);
                var metaDataWrapper = new MetaDataWrapper(metaData);
                var varsWrapper = new VariablesWrapper(variables);
                _dialogService = new DialogService();
                var apiConfiguration = LoadConfiguration();

                // SaveMetadata is handed over as a delegate, so the view model decides when
                // metadata is persisted but the form performs the writes.
                var viewModel = new TwitterSourceFormViewModel(metaDataWrapper, serviceProvider, new DialogService(),
                    connectionManagers, apiConfiguration, varsWrapper, SaveMetadata);

                // Lets the view model close this window itself, for example after saving or
                // cancelling.
                viewModel.RequestClose += Close;

                DataContext = viewModel;
                TfFooterControl.DataContext = new FooterControlViewModel(this);
                TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources(
                    "GarbeNix.TaskFactory.Components.UI.Resources.TwitterSource_50.png");
                Icon = ControlsHelper.GetIconFromResources(
                    "GarbeNix.TaskFactory.Components.UI.Resources.TwitterSource.ico");
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(
                    string.Format("An error occurred while loading the metadata for the twitter source. The error was '{0}'", ex.Message),
                    "Information", System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }

        private void InitComponent()
        {
            // Guards against loading the XAML twice into the same instance.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly segment of the relative pack URI includes the version number, so the
            // resource resolves against the versioned assembly name.
            var resourceLocator = new Uri(
                "/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() +
                ".UI;component/sources/twitter/views/twittersourceform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        private IRestApiConfiguration LoadConfiguration()
        {
            try
            {
                // A missing key or value yields null or the empty default, and both become an
                // empty string, which the next check catches.
                var configurationFile =
                    Convert.ToString(Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory",
                        "TwitterConfigurationFile", ""));

                if (string.IsNullOrEmpty(configurationFile))
                {
                    _dialogService.ShowMessage(
                        "Could not locate the twitter configuration file in the Registry under HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory. Please verify this setting exists",
                        "Failed finding configuration location");
                    // An empty endpoint list still lets the UI open; the endpoint then has to be
                    // entered by hand.
                    return new RestApiConfiguration {EndPoints = new List<IRestApiEndPoint>()};
                }

                if (File.Exists(configurationFile))
                {
                    var configuration = new RestApiConfiguration();
                    configuration.LoadConfiguration(configurationFile);
                    return configuration;
                }
                _dialogService.ShowMessage(
                    string.Format(
                        "Could not locate the twitter configuration file that is supposed to located at '{0}'. Please verify this file exists.",
                        configurationFile), "Failed loading configuration file");
                return new RestApiConfiguration {EndPoints = new List<IRestApiEndPoint>()};
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(
                    string.Format(
                        "Could not locate the twitter configuration file. Error was '{0}'. You still need to enter the end point manually when the UI opens. ",
                        ex.Message), "Failed loading configuration file");
                return new RestApiConfiguration {EndPoints = new List<IRestApiEndPoint>()};
            }
        }

        /// <summary>
        /// Outputs is copied to a local because a property cannot be passed by ref. Only the first
        /// connection marked IsSelected is saved, under the "SOCIALOAUTHCONNECTION" name. With none
        /// selected, no connection manager is written.
        /// </summary>
        private void SaveMetadata(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections)
        {
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);
            var outputs = wrapper.Outputs;
            SaveOutputs(_metaData, ref outputs);
            var conMgrs = connections.FirstOrDefault(x => x.IsSelected);
            if (conMgrs != null)
            {
                SaveConnectionManager(conMgrs.Connection, "SOCIALOAUTHCONNECTION", _metaData);
            }
        }
    }
}
