/*
 * Hosts the OAuth2 connection form and answers the messages its view model sends through the
 * default MvvmLight messenger. A parameters request opens the parameter editor. When that editor
 * reports the chosen values, they are written into the configuration's request URLs and bodies,
 * and a browser token dialog opens. A token request reads a config directory from the registry and
 * opens a token form with the view model's API key and secret. The message handlers are registered
 * in the constructor and unregistered when the window closes.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels;
using GarbeNix.TaskFactory.Models;
using System.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views
{
    /// <summary>
    /// Interaction logic for RestOAuth2Form.xaml
    /// </summary>
    public partial class RestOAuth2Form:BaseWindow
    {
        private readonly DialogService _dialogService;

        public RestOAuth2Form(ConnectionManager connectionManager)
        {
            // The XAML must be loaded before DataContext and the icon are set on the window.
            InitComponent(); 

            Messenger.Default.Register<GetTokenDialogMessage>(this, OnGetTokenDialogMessage);
            Messenger.Default.Register<GetParameterValuesMessage>(this, OnGetParameterValuesMessage);
            Messenger.Default.Register<RestApiParametersSetMessage>(this, OnRestApiParametersSet);


            _dialogService = new DialogService();
            var viewModel = new RestOAuth2ViewModel(connectionManager, new DialogService());
            DataContext = viewModel;
            viewModel.RequestClose += (sender, e) => this.Close();

            try
            {
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
                //a title icon does not serve much of a purpose, so a failure to load it is ignored
            }
        }

        private void OnRestApiParametersSet(RestApiParametersSetMessage message)
        {
            // The message is only usable with an OAuth2 configuration, because the four URL and
            // body fields exist only on that type.
            var config = message.Configuration as RestOAuth2ConnectionConfiguration;
            if (config == null)
            {
                throw new ArgumentException($"Could not set the rest api parameters. Expected type of Rest OAuth2 Configuration not found. Type was {message.Configuration.GetType()}");
            }

            // Empty fields are left as they are, and only fields with text get parameter values
            // substituted.
            if (! string.IsNullOrEmpty(config.AuthorizationRequestUrl))
            {
                config.AuthorizationRequestUrl = this.ReplaceParameterValue(message.Parameters, config.AuthorizationRequestUrl);   
            }

            if (! string.IsNullOrEmpty(config.AuthorizationRequestBody))
            {
                config.AuthorizationRequestBody = this.ReplaceParameterValue(message.Parameters, config.AuthorizationRequestBody);
            }

            if (!string.IsNullOrEmpty(config.AccessTokenRequestUrl))
            {
                config.AccessTokenRequestUrl = this.ReplaceParameterValue(message.Parameters, config.AccessTokenRequestUrl);
            }

            if (!string.IsNullOrEmpty(config.AccessTokenRequestBody))
            {
                config.AccessTokenRequestBody = this.ReplaceParameterValue(message.Parameters, config.AccessTokenRequestBody);
            }

            // Show opens the browser modelessly, so this handler returns at once.
            var dialog = new OAuth2TokenGetterFormBrowser(config);
            dialog.Show();
        }

        /// <summary>
        /// Replaces every case-insensitive occurrence of each parameter name with its value, one
        /// parameter after another, so each later replacement works on the output of the earlier
        /// ones.
        /// </summary>
        private string ReplaceParameterValue(IList<RestApiParameterWithValue> parameters, string value)
        {
            var modValue = value; 
            foreach (var param in parameters)
            {
                // Parameters without a value are skipped, so their names stay literally in the
                // text.
                if (string.IsNullOrEmpty(param.Value)) continue; 
                
                // Escaping makes the name match as literal text, so characters such as braces or
                // dots are not read as regex syntax.
                var regex = new System.Text.RegularExpressions.Regex(System.Text.RegularExpressions.Regex.Escape(param.Name ?? string.Empty),
                System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                // In a Regex replacement string, "$" starts a substitution, so it is doubled: a
                // value of "a$1" becomes "a$$1" and is inserted as "a$1".
                modValue = regex.Replace(modValue, param.Value.Replace("$", "$$"));
            }
            return modValue; 
        }

        private void OnGetParameterValuesMessage(GetParameterValuesMessage obj)
        {
            // The editor's OK sends RestApiParametersSetMessage, which fills in the values and opens
            // the browser.
            var dialog = new RestApiParametersEditor(obj.Configuration);
            dialog.Show();
        }

        private void OnGetTokenDialogMessage(GetTokenDialogMessage obj)
        {
            // GetValue gives the "" default when the value is missing and null when the key is
            // missing, and the ?. handles the null case.
            var registry =
                Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory", "OAuth2ConfigFilesDirectory", "")
                    ?.ToString();

            if (string.IsNullOrEmpty(registry))
            {
                _dialogService.ShowMessage(
                    "Could not locate the Facebook configuration file in the Registry under HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory. Please verify this setting exists",
                    "Failed finding configuration location");

                return;
            }
            
            // DataContext was set to a RestOAuth2ViewModel in the constructor, so this cast
            // depends on that assignment.
            var viewModel = (RestOAuth2ViewModel)DataContext;
            var oauth = new OAuth2TokenGetterForm(registry, viewModel.ApiKey, viewModel.ApiSecret);
            oauth.Show();
        }

        private void InitComponent()
        {
            // This guard means the XAML is loaded at most once for each window instance.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;

            var assemblyVersion = Common.GetVersionNumber();
            // The assembly name in the pack URI includes the version number, so the XAML is loaded
            // from the versioned assembly.
            var uri = new Uri($"/GarbeNix.TaskFactory.ConnectionManagers{assemblyVersion}.UI;component/restoauth2/views/restoauth2form.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, uri);
        }

        /// <summary>
        /// This hides the base Close, so the view model's RequestClose handler, which calls
        /// this.Close(), sets DialogResult first. WPF allows DialogResult to be set only when the
        /// window was opened with ShowDialog.
        /// </summary>
        public new void Close()
        {
            DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Unregistering the three handlers registered in the constructor keeps the messenger from
        /// sending messages to this form after it closes.
        /// </summary>
        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<GetTokenDialogMessage>(this, OnGetTokenDialogMessage);
            Messenger.Default.Unregister<GetParameterValuesMessage>(this, OnGetParameterValuesMessage);
            Messenger.Default.Unregister<RestApiParametersSetMessage>(this, OnRestApiParametersSet);
        }
    }
}
