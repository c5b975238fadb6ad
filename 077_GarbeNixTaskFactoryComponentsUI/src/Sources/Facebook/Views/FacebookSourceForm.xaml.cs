/*
 * Code-behind for the Facebook source editor window. The constructor loads the XAML, reads a REST
 * endpoint configuration file whose path comes from the registry, and builds a view model. It
 * hands the view model the metadata, connection, variable and dialog wrappers, plus SaveMetadata
 * as a callback. When the user saves, that callback writes custom properties, outputs and the
 * selected connection back into the component metadata captured at construction. Failures during
 * setup are reported in message boxes rather than thrown, so the window can open with no data
 * context or with an empty endpoint list.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.Facebook.Views
{
    #region Import Directives

    using Microsoft.Win32;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;

    using GarbeNix.TaskFactory.Components.UI.Sources.Facebook.ViewModels;
    using GarbeNix.TaskFactory.Components.UI.TFClasses;
    using GarbeNix.TaskFactory.Components.UI.TFControls;
    using GarbeNix.TaskFactory.Components.UI;
    using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
    using GarbeNix.TaskFactory.Models;
    using ConnectionManagerWrapper = GarbeNix.TaskFactory.ConnectionManagerWrapper;

    using System.Collections.Generic;

    using System;
    using System.IO;
    using System.Linq;
    using System.Windows.Forms;
    using System.Windows.Media;

    #endregion


    public partial class FacebookSourceForm : BaseWindow
    {
        #region Constants and Fields

        private ITfDialogService _dialogService;

        private IDTSComponentMetaData100 _metaData;

        #endregion


        public FacebookSourceForm(
            Connections connections,
            Variables variables,
            IDTSComponentMetaData100 metaData,
            IServiceProvider serviceProvider)
        {
            // The XAML must load before anything touches the named controls TfFooterControl and
            // TfHeaderControl further down.
            this.InitComponent();
            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "taskfactory-help-facebooksource";

            _metaData = metaData;

            try
            {
                var connectionManagers = this.BuildConnectionManagersCollection(connections);
                var metadataWrapper = new MetaDataWrapper(metaData);
                var variablesWrapper = new VariablesWrapper(variables);
                // This assignment must come before LoadConfiguration, which reports its problems
                // through _dialogService; the view model below gets a separate new DialogService
                // instance.
                this._dialogService = new DialogService();
                var configuration = this.LoadConfiguration();

                var viewModel = new FacebookSourceFormViewModel(
                    metadataWrapper,
                    serviceProvider,
                    new DialogService(),
                    connectionManagers,
                    configuration,
                    variablesWrapper,
                    this.SaveMetadata);
                // Lets the view model close this window without holding a reference to it.
                viewModel.RequestClose += this.Close;

                this.DataContext = viewModel;
                TfFooterControl.DataContext = new FooterControlViewModel(this);

                this.TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources(
                    "GarbeNix.TaskFactory.Components.UI.Resources.FacebookSource_50.png");

                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.FacebookSource.ico");
            }
            catch (Exception ex)
            {
                // Any exception during setup is shown and swallowed, so the window may still open
                // without a DataContext or header images.
                MessageHandler.ShowMessage(
                    $"An error occurred while loading the metadata for the Facebook source. The error was '{ex.Message}'",
                    "Information",
                   MessageBoxButtons.OK,
                    MessageBoxIcon.Asterisk);
            }
        }

        private void InitComponent()
        {
            // The _contentLoaded flag makes repeated calls load the XAML only once.
            if (this._contentLoaded)
            {
                return;
            }

            this._contentLoaded = true;
            // The resource URI includes the version number from ControlsHelper, so it resolves
            // only against an assembly whose name carries that same version.
            var resourceLocator = new Uri(
                "/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/sources/facebook/views/facebooksourceform.xaml",
                UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        /// <summary>
        /// Never throws and never returns null. A missing registry value, a missing file, or any
        /// exception each produce a configuration with an empty EndPoints list after a message is
        /// shown.
        /// </summary>
        private IRestApiConfiguration LoadConfiguration()
        {
            try
            {
                // Registry.GetValue returns null when the key itself is absent and the given
                // empty-string default when only the value is absent. The ?? covers the first
                // case, so both end up as an empty path.
                string configurationFile = (Registry.GetValue(
                    @"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory",
                    "FacebookConfigurationFile",
                    string.Empty) ?? string.Empty).ToString();

                if (string.IsNullOrEmpty(configurationFile))
                {
                    _dialogService.ShowMessage(
                        @"Could not locate the Facebook configuration file in the Registry under HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory. Please verify this setting exists",
                        "Failed finding configuration location");
                    return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };
                }

                if (File.Exists(configurationFile))
                {
                    RestApiConfiguration restApiConfiguration = new RestApiConfiguration();
                    restApiConfiguration.LoadConfiguration(configurationFile);
                    return restApiConfiguration;
                }

                _dialogService.ShowMessage(
                    $"Could not locate the Facebook configuration file that is supposed to located at '{configurationFile}'. Please verify this file exists.",
                    "Failed loading configuration file");
                    return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };

            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(
                    $"Could not locate the Facebook configuration file. Error was '{ex.Message}'. You still need to enter the end point manually when the UI opens. ",
                    "Failed loading configuration file");
                return new RestApiConfiguration { EndPoints = new List<IRestApiEndPoint>() };
            }
        }


        #region Save Data
        /// <summary>
        /// Invoked by the view model as its save callback. It writes into the _metaData captured in
        /// the constructor, not into the wrapper passed in.
        /// </summary>
        private void SaveMetadata(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections)
        {
            SaveCustomProperties(_metaData.CustomPropertyCollection, wrapper.CustomProperties);

            var outputs = wrapper.Outputs;
            this.SaveOutputs(_metaData, ref outputs);

            // Only the first connection marked IsSelected is saved. If none is selected, the
            // existing SOCIALOAUTHCONNECTION reference is left unchanged.
            var selectedSalesforceConnection = connections.FirstOrDefault(x => x.IsSelected);
            if (selectedSalesforceConnection != null)
            {
                this.SaveConnectionManager(selectedSalesforceConnection.Connection, "SOCIALOAUTHCONNECTION", _metaData);
            }
        }
        #endregion
    }
}
