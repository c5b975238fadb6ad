/*
 * A WPF window that obtains an OAuth2 access token from a configured service and hands it back to
 * the rest of the application. The user fills in the configured parameters. The click handler
 * writes their values into the configuration's URLs and bodies, then either opens the
 * authorization URL in the embedded browser or requests a token directly. Each navigation is
 * checked for the grant code query parameter. When the code is found it is exchanged for a token,
 * the JSON reply is mapped to a TokenSelectedMessage, the message is broadcast on the MvvmLight
 * messenger, and the window closes. The _gotCode flag stops the same code from being exchanged
 * more than once.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Web;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Models;
using TokenSelectedMessage = GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages.TokenSelectedMessage;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views
{
    public partial class OAuth2TokenGetterFormBrowser : BaseWindow
    {
        /// <summary>
        /// Shared with the caller and changed in place: GetTokenButton_Click overwrites its request
        /// URLs and bodies with the substituted text.
        /// </summary>
        private readonly RestOAuth2ConnectionConfiguration _configuration;
        private readonly DialogService _dialogService;
        /// <summary>
        /// Set before the code exchange starts. Cleared again on a non-200 reply or a non-JSON
        /// exception. It stays set after a JsonException or a null reply, so later navigations only
        /// update the URL box.
        /// </summary>
        private bool _gotCode = false;


        /// <summary>
        /// The XAML must be loaded first, because the named controls it creates are used below. A
        /// failure to load the icon is ignored. The parameter grid gets one editable wrapper per
        /// configured parameter, and later steps read the user's values back from that collection.
        /// </summary>
        public OAuth2TokenGetterFormBrowser(RestOAuth2ConnectionConfiguration configuration)
        {
            _configuration = configuration;
            InitComponent();

            try
            {
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
                //Swallow exception
            }

            _dialogService = new DialogService();
            ParametersList.ItemsSource =
                new ObservableCollection<RestApiParameterWithValue>(_configuration.Parameters.Select(x => new RestApiParameterWithValue(x)));
        }


        /// <summary>
        /// SetSilent does nothing while the browser has no document, so it runs again after every
        /// completed navigation, when a document exists.
        /// </summary>
        private void LoginWebBrowser_OnNavigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            SetSilent(LoginWebBrowser, true);
        }

        private void LoginWebBrowser_OnNavigating(object sender, System.Windows.Navigation.NavigatingCancelEventArgs e)
        {
            SetSilent(LoginWebBrowser, true);
            var key = _configuration.GrantCodeQueryStringParameter;
            CurrentUrl.Text = e.Uri.ToString();

            if (_gotCode)
                return;

            if (e.Uri.ToString().Contains(string.Format("{0}=", key)))
            {
                var code = ParseQueryString(e.Uri.PathAndQuery)[key];
                try
                {
                    // A JsonException means a configured JSON path is missing from the reply, so
                    // the flag stays set and the same code is not sent again. Any other exception
                    // clears the flag, so a later navigation can retry.
                    _gotCode = true;
                    GetToken(code);
                }
                catch (JsonException ex)
                {
                    _dialogService.ShowMessage(ex.Message, "Error");
                }
                catch (Exception ex)
                {
                    _gotCode = false;
                    _dialogService.ShowMessage(ex.Message, "Error");
                }
            }
        }

        /// <summary>
        /// Called with the grant code from the browser, or with an empty string when no
        /// authorization URL is configured. In that case "{GrantCode}" becomes empty. Proxy
        /// settings come from the form. A non-numeric port makes Convert.ToInt32 throw, and the
        /// caller's catch shows the error.
        /// </summary>
        public void GetToken(string code)
        {
            // Placeholders are replaced in local copies, so later calls still see "{GrantCode}"
            // in the configuration.
            var accessTokenRequestUrl = _configuration.AccessTokenRequestUrl.Replace("{GrantCode}", code);
            var accessTokenRequestBody = _configuration.AccessTokenRequestBody;

            if (!string.IsNullOrEmpty(accessTokenRequestBody))
            {
                accessTokenRequestBody = accessTokenRequestBody.Replace("{GrantCode}", code);
            }

            // A fresh connection per call, so LastStatus reflects only this request.
            var connection = new BasicRestConnection();

            if (!string.IsNullOrEmpty(ProxyHost.Text))
            {
                connection.ProxyHost = ProxyHost.Text;

                if (!string.IsNullOrEmpty(ProxyPort.Text))
                {
                    connection.ProxyPort = Convert.ToInt32(ProxyPort.Text);
                }

                connection.ProxyUserName = ProxyUserName.Text;
                connection.ProxyPassword = ProxyPassword.Password;
            }
            
            // When no headers are configured, null is passed instead of an empty list.
            var apiResults = connection.GetApiWebRequestString(_configuration.AccessTokenRequestMethod, 
                                                               accessTokenRequestUrl, 
                                                               accessTokenRequestBody, 
                                                               string.Empty,
                                                               _configuration.Headers?.Select(x => new RestRequestHeader(x.Name, x.Value)).ToList());

            if (apiResults == null)
                return;

            // Only an exact 200 counts as success. Any other status, including other 2xx codes,
            // shows the status and the raw reply.
            if (connection.LastStatus != 200)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.CurrentCulture, "The last request failed with a status of '{0}' - '{1}'. The response returned was '{2}'", connection.LastStatus, connection.LastStatusMessage, apiResults), "Failed to get token");
                // Cleared on a non-200 reply, as on a failed request, so a later navigation
                // carrying the code can try again.
                _gotCode = false;
                return;
            }

            var jsonReader = new JsonTextReader(new StringReader(apiResults));
            var serializer = new JsonSerializer();
            var parsedResults = serializer.Deserialize(jsonReader);

            // Only a top-level JSON object is mapped. An array or a plain value is ignored, and
            // the window stays open without sending anything.
            if (parsedResults.GetType() == typeof(JObject))
            {
                var jObject = (JObject)parsedResults;
                
                var token = BuildSelectedTokenMessage(jObject);

                // The message is null when no access token path is configured. Nothing is sent and
                // the window stays open.
                if (token != null)
                {
                    Messenger.Default.Send(token);
                    Close();
                }
            }
        }


        /// <summary>
        /// The query is a Json.NET path such as "data.access_token". A missing property throws a
        /// JsonException naming both the path and the friendly name, so the user sees which setting
        /// is wrong.
        /// </summary>
        private string GetJsonObjectValue(JObject o, string query, string friendlyName)
        {
            var result = o.SelectToken(query);

            if (result == null)
                throw new JsonException(string.Format(CultureInfo.InvariantCulture, "Could not find property '{0}' used to retrieve the '{1}' value. This indicated a problem with the current configuration file.", query, friendlyName));

            return result.ToString();
        }

        /// <summary>
        /// The access token is required. The expiry is optional, but it throws if its path is
        /// configured and not found. The refresh token is optional and falls back to an empty
        /// string when its path is missing.
        /// </summary>
        private TokenSelectedMessage BuildSelectedTokenMessage(JObject o)
        {
            if (!string.IsNullOrEmpty(_configuration.AccessTokenJsonToken))
            {
                var expiresIn = string.Empty;
                var bearerToken = false;
                var refreshToken = string.Empty;
                var refreshTokenRequestUrl = string.Empty;
                var refreshTokenRequestUrlQueryParameters = string.Empty;
                var tokenPath = "access_token";
                var accessToken = GetJsonObjectValue(o, _configuration.AccessTokenJsonToken, "Access Token");

                if (!string.IsNullOrEmpty(_configuration.AccessTokenExpiresInJsonToken))
                {
                    var expiresInToken = GetJsonObjectValue(o, _configuration.AccessTokenExpiresInJsonToken, "Access Token Expires In");

                    if (!string.IsNullOrEmpty(expiresInToken) && !string.IsNullOrEmpty(_configuration.AccessTokenExpiresInMode))
                    {
                        // "seconds" counts from the local clock: 3600 gives one hour from now.
                        // "epoch" counts from 1970-01-01 UTC: 86400 gives 2 January 1970 00:00
                        // UTC, kept in UTC. Both are formatted with the current culture. Any other
                        // mode leaves expiresIn empty.
                        switch (_configuration.AccessTokenExpiresInMode)
                        {
                            case "seconds":
                                expiresIn = DateTime.Now.AddSeconds(Convert.ToDouble(expiresInToken)).ToString(CultureInfo.CurrentCulture.DateTimeFormat);
                                break;
                            case "epoch":
                                DateTime date = new DateTime(1970, 01, 01, 0, 0, 0, DateTimeKind.Utc);
                                expiresIn = date.AddSeconds(Convert.ToDouble(expiresInToken)).ToString(CultureInfo.CurrentCulture.DateTimeFormat);
                                break;
                        }
                    }
                }


                if (!string.IsNullOrEmpty(_configuration.RefreshTokenJsonPath))
                {
                    var refreshObject = o.SelectToken(_configuration.RefreshTokenJsonPath);

                    if (refreshObject != null)
                    {
                        refreshToken = refreshObject.ToString();
                    }
                }

                refreshTokenRequestUrl = _configuration.RefreshTokenRequestUrl;
                refreshTokenRequestUrlQueryParameters = _configuration.RefreshTokenRequestBody;
                
                bearerToken = _configuration.IsBearerToken;
                tokenPath = _configuration.AccessTokenJsonToken;

                // Reads the values the user entered in the grid. "{ApiKey}" and "{ApiSecret}" are
                // matched by exact, case-sensitive key. If either is absent, an empty string is
                // used.
                var parameters = ((ObservableCollection<RestApiParameterWithValue>)ParametersList.ItemsSource).ToList();
                var message = new TokenSelectedMessage
                {
                    AccessToken = accessToken,
                    ExpiresIn = expiresIn,
                    IsBearerToken = bearerToken,
                    RefreshToken = refreshToken,
                    RefreshTokenRequestUrl = refreshTokenRequestUrl,
                    RefreshTokenRequestUrlQueryParameters = refreshTokenRequestUrlQueryParameters,
                    AccessTokenJsonPath = tokenPath,
                    RefreshTokenRequestMethod = (GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod)_configuration.RefreshTokenRequestMethod,
                    ApiKey = parameters.FirstOrDefault(x => x.Key == "{ApiKey}") == null ? string.Empty : parameters.FirstOrDefault(x => x.Key == "{ApiKey}").Value,
                    ApiSecret = parameters.FirstOrDefault(x => x.Key == "{ApiSecret}") == null ? string.Empty : parameters.FirstOrDefault(x => x.Key == "{ApiSecret}").Value,
                };

                // Headers are copied into new Header objects. If the configuration list is null,
                // the message property is left unset.
                var headers = _configuration.RefreshTokenHeaders;
                if (headers != null)
                    message.RefreshTokenHeaders = headers.Select(x => new Header(x.Name, x.Value)).ToList();

                var mergedHeaders = _configuration.Headers;
                if (mergedHeaders != null)
                    message.Headers = mergedHeaders.Select(x => new Header(x.Name, x.Value)).ToList();

                return message;
            }
            return null;
        }

        /// <summary>
        /// Everything up to the first '?' is dropped, then the rest is split on '&amp;' and '='. A
        /// pair without exactly one '=' keeps its name with an empty value: "flag" and "a=b=c" both
        /// map to "". Values are not URL-decoded. A repeated name makes the indexer return the
        /// joined values, so "code=1&amp;code=2" yields "1,2".
        /// </summary>
        private static NameValueCollection ParseQueryString(string s)
        {
            var nvc = new NameValueCollection();

            // remove anything other than query string from uri
            if (s.Contains("?"))
            {
                s = s.Substring(s.IndexOf('?') + 1);
            }

            foreach (string vp in System.Text.RegularExpressions.Regex.Split(s, "&"))
            {
                var singlePair = System.Text.RegularExpressions.Regex.Split(vp, "=");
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

        /// <summary>
        /// Releases the browser control when the window closes.
        /// </summary>
        private void BaseWindow_Closing(object sender, CancelEventArgs e)
        {
            LoginWebBrowser.Dispose();
        }

        /// <summary>
        /// Obtains the underlying IWebBrowser2 through the document's COM service provider and sets
        /// its Silent property with a late-bound property put. This stops the browser from showing
        /// dialog boxes such as script errors. Nothing happens if there is no document or no
        /// browser object is returned.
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
                sp.QueryService(ref IID_IWebBrowserApp, ref IID_IWebBrowser2, out webBrowser);
                if (webBrowser != null)
                {
                    webBrowser.GetType().InvokeMember("Silent", BindingFlags.Instance | BindingFlags.Public | BindingFlags.PutDispProperty, null, webBrowser, new object[] { silent });
                }
            }
        }

        /// <summary>
        /// Loads the window's XAML from the UI assembly. The assembly name includes the version
        /// number, so the URI must track it. The guard makes any later call do nothing.
        /// </summary>
        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/restoauth2/views/oauth2tokengetterbrowser.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        /// <summary>
        /// Every required parameter left empty is listed, one line each, and nothing else happens
        /// until all are filled. Substituted text is stored back into the configuration. A later
        /// click therefore finds the already replaced placeholders gone and keeps the first values.
        /// </summary>
        private void GetTokenButton_Click(object sender, RoutedEventArgs e)
        {
            var parameters = ((ObservableCollection<RestApiParameterWithValue>)ParametersList.ItemsSource).ToList();

            var requiredSpecified = parameters.Where(x => x.Required && string.IsNullOrEmpty(x.Value))
                .Aggregate(string.Empty, (current, param) => current + string.Format(CultureInfo.InvariantCulture, "The parameter named '{0}' is required. Please enter a value.\n", param.Name));

            if (!string.IsNullOrEmpty(requiredSpecified))
            {
                _dialogService.ShowMessage(requiredSpecified, "Required Parameters.");
                return;
            }

            LoginWebBrowser.Visibility = Visibility.Visible;
            CurrentUrl.Visibility = Visibility.Visible;

            if (!string.IsNullOrEmpty(_configuration.AuthorizationRequestUrl))
            {
                _configuration.AuthorizationRequestUrl = ReplaceParameterValue(parameters, _configuration.AuthorizationRequestUrl);
            }

            if (!string.IsNullOrEmpty(_configuration.AuthorizationRequestBody))
            {
                _configuration.AuthorizationRequestBody = ReplaceParameterValue(parameters, _configuration.AuthorizationRequestBody);
            }

            if (!string.IsNullOrEmpty(_configuration.AccessTokenRequestUrl))
            {
                _configuration.AccessTokenRequestUrl = ReplaceParameterValue(parameters, _configuration.AccessTokenRequestUrl);
            }

            if (!string.IsNullOrEmpty(_configuration.AccessTokenRequestBody))
            {
                _configuration.AccessTokenRequestBody = ReplaceParameterValue(parameters, _configuration.AccessTokenRequestBody);
            }

            // With an authorization URL, the browser takes over and the code arrives through the
            // Navigating handler. Without one, the token is requested at once and any failure is
            // shown here.
            if (!string.IsNullOrEmpty(_configuration.AuthorizationRequestUrl))
            {
                LoginWebBrowser.Navigate(_configuration.AuthorizationRequestUrl);
            }
            else
            {
                try
                {
                    GetToken(string.Empty);
                }
                catch (Exception ex)
                {
                    _dialogService.ShowMessage(ex.Message, "Error");
                }
            }
        }

        /// <summary>
        /// Parameters are applied in list order, and the key match ignores case. Example: key
        /// "{ClientId}" with value "abc" turns "id={clientid}" into "id=abc". A parameter with an
        /// empty value is skipped, so its placeholder stays in the text. Values are used as Regex
        /// replacement patterns, so '$' sequences in them are interpreted.
        /// </summary>
        private string ReplaceParameterValue(List<RestApiParameterWithValue> parameters, string value)
        {
            var replaceValue = value;
            foreach (var parameter in parameters)
            {
                if (string.IsNullOrEmpty(parameter.Value))
                    continue;

                // The key is matched as case-insensitive literal text, so regex characters in it
                // match themselves.
                var r = new System.Text.RegularExpressions.Regex(System.Text.RegularExpressions.Regex.Escape(parameter.Key), System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                replaceValue = r.Replace(replaceValue, parameter.Value);
            }

            return replaceValue;
        }

        /// <summary>
        /// A local COM declaration of the OLE IServiceProvider interface, used by SetSilent to get
        /// the browser object behind the document. PreserveSig returns the HRESULT instead of
        /// throwing, and SetSilent relies only on whether the out object is null. The out object is
        /// marshalled as IDispatch so that InvokeMember can set properties on it.
        /// </summary>
        [ComImportAttribute()]
        [GuidAttribute("6D5140C1-7436-11CE-8034-00AA006009FA")]
        [InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
        interface IOleServiceProvider
        {
            [PreserveSig]
            int QueryService([In] ref Guid guidService, [In] ref Guid riid, [MarshalAs(UnmanagedType.IDispatch)] out object ppvObject);
        }
    }
}
