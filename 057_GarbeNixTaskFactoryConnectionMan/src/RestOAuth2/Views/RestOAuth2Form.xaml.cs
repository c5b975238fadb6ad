using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.Win32;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Models;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Views;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views
{
    /// <summary>
    /// Interaction logic for RestOAuth2Form.xaml
    /// </summary>
    public partial class RestOAuth2Form : BaseWindow
    {
        /// <summary>
        /// Message boxes raised by this window itself go through this service; the view model gets
        /// its own instance.
        /// </summary>
        private readonly DialogService _dialogService;

        #region Constructors

        /// <summary>
        /// Registers for three messenger messages, so the window must be closed through the Closing
        /// handler to unregister them, or the messenger keeps routing to a dead window.
        /// </summary>
        public RestOAuth2Form(ConnectionManager connectionManager)
        {
            this.InitComponent();
            // Each handler opens a separate, non-modal token window; this dialog does not wait for
            // it.
            Messenger.Default.Register<GetTokenDialogMessage>(this, this.OnGetTokenDialogMessage);
            Messenger.Default.Register<GetParameterValuesMessage>(this, this.OnGetParameterValuesMessage);
            Messenger.Default.Register<RestApiParametersSetMessage>(this, this.OnRestApiParametersSet);

            _dialogService = new DialogService();
            var viewModel = new RestOAuth2ViewModel(connectionManager, new DialogService());
            this.DataContext = viewModel;
           
            // The view model's close request goes through the shadowing Close below, so closing
            // from the view model always reports DialogResult true.
            viewModel.RequestClose += (sender, e) => { this.Close(); };
            // A missing or unreadable icon resource is ignored; the window still opens with the
            // default icon.
            try
            {
                this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch { }
        }

        #endregion

        #region Methods

        // applies the parameter values and opens the token getter
        private void OnRestApiParametersSet(RestApiParametersSetMessage message)
        {
            // Only the OAuth2 configuration type can be handled; any other type is rejected with
            // its type name in the message.
            var daConfig = message.Configuration as RestOAuth2ConnectionConfiguration;
            if (daConfig == null)
                throw new ArgumentException(string.Format(CultureInfo.InvariantCulture, "Could not set the rest api parameters. Expected type of Rest OAuth2 Configuration not found. Type was {0}", message.Configuration.GetType()));

            // Empty or null templates are left as they are; only non-empty ones get parameter
            // substitution.
            if (!string.IsNullOrEmpty(daConfig.AuthorizationRequestUrl))
                daConfig.AuthorizationRequestUrl = ReplaceParameterValue(message.Parameters, daConfig.AuthorizationRequestUrl);

            if (!string.IsNullOrEmpty(daConfig.AuthorizationRequestBody))
                daConfig.AuthorizationRequestBody = ReplaceParameterValue(message.Parameters, daConfig.AuthorizationRequestBody);

            if (!string.IsNullOrEmpty(daConfig.AccessTokenRequestUrl))
                daConfig.AccessTokenRequestUrl = ReplaceParameterValue(message.Parameters, daConfig.AccessTokenRequestUrl);

            if (!string.IsNullOrEmpty(daConfig.AccessTokenRequestBody))
                daConfig.AccessTokenRequestBody = ReplaceParameterValue(message.Parameters, daConfig.AccessTokenRequestBody);

            // The configuration is changed in place before the browser form gets it, so the form
            // sees the substituted values.
            var tokenGetter = new OAuth2TokenGetterFormBrowser(daConfig);
            tokenGetter.Show();
        }

        /// <summary>
        /// Each parameter name is matched as case-insensitive literal text, so regex characters in
        /// a name match themselves. Parameters run in list order, and a
        /// later one can rewrite text inserted by an earlier one. Parameters with a null or empty
        /// value are skipped, leaving their placeholders in the text.
        /// </summary>
        private string ReplaceParameterValue(System.Collections.Generic.IList<GarbeNix.TaskFactory.Models.RestApiParameterWithValue> parameters, string value)
        {
            var returnVal = value;
            foreach (var param in parameters)
            {
                if (!string.IsNullOrEmpty(param.Value))
                {
                    // With a parameter named "{Tenant}" and value "abc", the text "x/{tenant}/y"
                    // becomes "x/abc/y"; names are escaped so they match literally.
                    var reg = new Regex(Regex.Escape(param.Name), RegexOptions.IgnoreCase);
                    returnVal = reg.Replace(returnVal, param.Value);
                }    
            }

            // if we couldn't replace with a parameter value, return the value that was passed in
            return returnVal; 
        }

        private void OnGetParameterValuesMessage(GetParameterValuesMessage obj)
        {
            // The editor's OK sends RestApiParametersSetMessage, which fills in the values and opens
            // the browser.
            var parametersEditor = new RestApiParametersEditor(obj.Configuration);
            parametersEditor.Show();
        }

        private void OnGetTokenDialogMessage(GetTokenDialogMessage obj)
        {
            // A missing key or value falls back to an empty string, so the null check and the
            // empty check share one path.
            var pathToFiles = (Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "OAuth2ConfigFilesDirectory", "") ?? "").ToString();
            if (string.IsNullOrEmpty(pathToFiles))
            {
                _dialogService.ShowMessage(
                    "Could not locate the Facebook configuration file in the Registry under HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory. Please verify this setting exists",
                    "Failed finding configuration location");
                return;
            }
            
            // The key and secret are read from the bound view model at the moment the message
            // arrives.
            var viewModel = (RestOAuth2ViewModel) DataContext;

            var getToken = new OAuth2TokenGetterForm(pathToFiles, viewModel.ApiKey, viewModel.ApiSecret);
            getToken.Show();
        }

        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            // The component path embeds the assembly version number, so it must match the assembly
            // name the build produces or loading fails.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/restoauth2/views/restoauth2form.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        #endregion
        

        /// <summary>
        /// Close the form and set the dialogresults to true.
        /// </summary>
        public new void Close()
        {
            // Setting DialogResult throws if the window was not shown with ShowDialog.
            this.DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Unregisters the same three handlers registered in the constructor; this runs for every
        /// close path, including the system close button.
        /// </summary>
        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<GetTokenDialogMessage>(this, this.OnGetTokenDialogMessage);
            Messenger.Default.Unregister<GetParameterValuesMessage>(this, this.OnGetParameterValuesMessage);
            Messenger.Default.Unregister<RestApiParametersSetMessage>(this, this.OnRestApiParametersSet);
        }
    }
}
