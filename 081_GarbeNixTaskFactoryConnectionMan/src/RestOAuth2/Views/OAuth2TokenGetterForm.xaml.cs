/*
 * Hosts an OAuth2 authorization-code login in an embedded WebBrowser and lets the user pick the
 * access token from the reply. The Get Token button opens the view model's authorization URL, and
 * every navigation is watched for the grant-code query parameter. When it appears, the code is
 * handed to the view model's GetToken. The token results come back as a
 * TokenResultsReceivedMessage and are shown as a tree. The selected node's header is sent on as a
 * TokenSelectedMessage before the window closes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using System.Windows.Threading;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views
{
    public partial class OAuth2TokenGetterForm : BaseWindow
    {
        /// <summary>
        /// Shows parse and token-request errors raised inside this window.
        /// </summary>
        private readonly DialogService _dialogService;

        public OAuth2TokenGetterForm(string pathToFiles, string appKey, string appSecret)
        {
            InitComponent();

            // Registered before the view model exists, so results are caught even if the view
            // model sends them at once; BaseWindow_Closing removes this registration.
            Messenger.Default.Register<TokenResultsReceivedMessage>(this, OnTokenResultsReceived);

            _dialogService = new DialogService();
            var viewModel = new OAuth2TokenGetterViewModel(pathToFiles, appKey, appSecret, new DialogService());

            // Lets the view model close the window without holding a reference to it.
            viewModel.RequestClose += (sender, e) => Close();
            DataContext = viewModel;

            try
            {
                // A missing or unreadable icon resource only leaves the default icon, so the
                // failure is swallowed.
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
                // ignored
            }
        }



        private void OnTokenResultsReceived(TokenResultsReceivedMessage obj)
        {
            try
            {
                // Expects the results to be a JSON object at the top level; an array or plain text
                // throws and ends in the error dialog below.
                var reader = new JsonTextReader(new StringReader(obj.Results));
                var dict = new JsonSerializer().Deserialize<Dictionary<string, object>>(reader);

                // Every top-level key becomes a child of this node, and its value becomes a leaf
                // under that key.
                var root = new TreeViewItem { Header = "Root" };
                BuildTree(dict, root);

                ResultsTreeView.Items.Add(root);
                // Results are added to the tree rather than replacing what is there, so a second
                // token request adds a second Root.
                GetResultsTabItem.IsSelected = true;
                GetResultsTabItem.Visibility = Visibility.Visible;
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage($"An error occurred while parsing the token request results. Error was '{ex.Message}'. Results returned were '{obj.Results}'", "Could not parse token request results.");
            }
        }

        /// <summary>
        /// Adds one node per key under the given node, with the value's text as a single child
        /// leaf. For {"access_token":"abc"} this gives Root &gt; access_token &gt; abc.
        /// </summary>
        public void BuildTree(Dictionary<string, object> dictionary, TreeViewItem node)
        {
            foreach (var keyValuePair in dictionary)
            {
                var childNode = new TreeViewItem() { Header = keyValuePair.Key };
                node.Items.Add(childNode);

                if (keyValuePair.GetType() == typeof(Dictionary<string, object>))
                {
                    BuildTree((Dictionary<string, object>)keyValuePair.Value, childNode);
                }
                else if (keyValuePair.GetType() == typeof(ArrayList))
                {
                    foreach (string element in (ArrayList)keyValuePair.Value)
                    {
                        var childChildNode = new TreeViewItem() { Header = element };
                        childNode.Items.Add(childChildNode);
                    }
                }
                else
                {
                    var childChildNode = new TreeViewItem() { Header = keyValuePair.Value.ToString() };
                    childNode.Items.Add(childChildNode);
                }
            }
        }
        


        /// <summary>
        /// Re-applies silent mode after each page load, since SetSilent does nothing until the
        /// browser has a document.
        /// </summary>
        private void LoginWebBrowser_OnNavigated(object sender, NavigationEventArgs e)
        {
            SetSilent(LoginWebBrowser, true);
        }

        /// <summary>
        /// Runs before every navigation, including the redirect back from the provider that carries
        /// the grant code.
        /// </summary>
        private void LoginWebBrowser_OnNavigating(object sender, NavigatingCancelEventArgs e)
        {
            SetSilent(LoginWebBrowser, true);
            var viewModel = (OAuth2TokenGetterViewModel) DataContext;
            var responseTypeQueryStringParameterName = viewModel.GrantCodeQueryStringParameter;

            CurrentUrl.Text = e.Uri.ToString();

            // The test looks at the whole URL, while the parsing below reads only the path and
            // query.
            if (e.Uri.ToString().Contains($"{responseTypeQueryStringParameterName}="))
            {
                // With "/cb?code=abc&state=x" this yields code=abc and state=x.
                var queryString = ParseQueryString(e.Uri.PathAndQuery);

                var code = queryString[responseTypeQueryStringParameterName];

                try
                {
                    // A failed token request is reported in a dialog, and the browser keeps
                    // navigating to the redirect target.
                    viewModel.GetToken(code);
                }
                catch (JsonException exception)
                {
                    _dialogService.ShowMessage(exception.Message, "Error");
                }
                catch (Exception exception)
                {
                    _dialogService.ShowMessage(exception.Message, "Error");
                }
            }
        }

        /// <summary>
        /// Takes everything after the first "?" and splits it into name=value pairs on "&amp;".
        /// Values keep the form they have in the URL. A part without "=" gets an empty value, and
        /// so does one with more than one "=", as "a=b=c" becomes ("a", "").
        /// </summary>
        private static System.Collections.Specialized.NameValueCollection ParseQueryString(string s)
        {
            var nvc = new System.Collections.Specialized.NameValueCollection();

            if (s.Contains("?"))
            {
                s = s.Substring(s.IndexOf('?') + 1);
            }

            foreach (string vp in Regex.Split(s, "&"))
            {
                string[] singlePair = Regex.Split(vp, "=");
                if (singlePair.Length == 2)
                {
                    nvc.Add(singlePair[0], singlePair[1]);
                }
                else
                {
                    nvc.Add(singlePair[0], string.Empty);
                }
            }
            return nvc;
        }

        private void GetTokenButton_OnClick(object sender, RoutedEventArgs e)
        {
            var viewModel = (OAuth2TokenGetterViewModel) DataContext;

            LoginWebBrowser.Navigate(viewModel.GetAuthorizationUrl());
        }

        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            // SelectedValue is the selected TreeViewItem; when nothing is selected it is null.
            if (ResultsTreeView.SelectedValue == null)
            {
                MessageBox.Show("You must select the access token.");
                return;
            }

            // Only the selected node's header is sent, so the user has to pick the value leaf;
            // picking the key node would send the key name.
            var message = new TokenSelectedMessage()
            {
                AccessToken = ((TreeViewItem)ResultsTreeView.SelectedValue).Header.ToString()
            };

            Messenger.Default.Send(message);
            Close();
        }

        private void BaseWindow_Closing(object sender, CancelEventArgs e)
        {
            // Stops the messenger from delivering later results to a closed window.
            Messenger.Default.Unregister<TokenResultsReceivedMessage>(this, OnTokenResultsReceived);
            LoginWebBrowser.Dispose();
        }

        #region Misc

        /// <summary>
        /// Sets the IWebBrowser2 Silent property through COM so that script error dialogs do not
        /// pop up over the login pages.
        /// </summary>
        public static void SetSilent(WebBrowser browser, bool silent)
        {
            if (browser == null)
                throw new ArgumentNullException("browser");

            // get an IWebBrowser2 from the document
            IOleServiceProvider sp = browser.Document as IOleServiceProvider;
            if (sp != null)
            {
                Guid IID_IWebBrowserApp = new Guid("0002DF05-0000-0000-C000-000000000046");
                Guid IID_IWebBrowser2 = new Guid("D30C1661-CDAF-11d0-8A3E-00C04FC9E26E");

                object webBrowser;
                // Asks the document's service provider for the top-level browser object as
                // IWebBrowser2.
                sp.QueryService(ref IID_IWebBrowserApp, ref IID_IWebBrowser2, out webBrowser);
                if (webBrowser != null)
                {
                    // The property is set by late-bound IDispatch, so no interop assembly for the
                    // browser is needed.
                    webBrowser.GetType().InvokeMember("Silent", BindingFlags.Instance | BindingFlags.Public | BindingFlags.PutDispProperty, null,
                        webBrowser, new object[] { silent });
                }
            }
        }

        


        #endregion

        #region InitializeComponent
        private void InitComponent()
        {
            #pragma warning disable 1591

            // Loads the XAML only once per instance.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name in the resource URI includes the product version, so the XAML
            // resolves only inside the assembly built for that version.
            Uri resourceLocater = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/restoauth2/views/oauth2tokengetter.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        #endregion


        #region IOleServiceProvider For WebBrowserSilentMode

        /// <summary>
        /// COM IServiceProvider, declared here only for SetSilent.
        /// </summary>
        [ComImport, Guid("6D5140C1-7436-11CE-8034-00AA006009FA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        private interface IOleServiceProvider
        {
            [PreserveSig]
            int QueryService(
                [In] ref Guid guidService,
                [In] ref Guid riid,
                [Out, MarshalAs(UnmanagedType.IDispatch)] out object ppvObject);
        }
        #endregion


        #pragma warning restore 1591
    }
}
