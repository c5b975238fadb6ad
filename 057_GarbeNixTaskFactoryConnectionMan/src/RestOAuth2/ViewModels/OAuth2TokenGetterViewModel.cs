/*
 * Runs a dialog that gets an OAuth2 access token. Choosing one of the configurations loaded from a
 * directory copies its URLs, methods and JSON paths into bindable, editable properties.
 * GetAuthorizationUrl builds the sign-in URL with the key and secret filled in. GetToken takes a
 * grant code, calls the token endpoint (through a proxy if one is set) and parses the JSON reply.
 * If an access-token path is set, it sends a TokenSelectedMessage over the MVVM Light messenger
 * and raises RequestClose; otherwise it shows the raw reply and broadcasts it as a
 * TokenResultsReceivedMessage.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Net;
using System.Security;
using System.Text;
using System.Windows.Forms;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels
{
    /// <summary>
    /// Setters raise change notifications by property name so WPF bindings refresh. The proxy
    /// setters skip the notification when the value is unchanged.
    /// </summary>
    public class OAuth2TokenGetterViewModel : ViewModelBase
    {
        private readonly ITfDialogService _dialogService;
        private string _appKey;
        private string _appSecret;
        private ObservableCollection<OAuthConfiguration> _configurations;
        private ObservableCollection<RestRequestHeader> _headers;
        private string _authorizationRequestReturnUrl;
        private string _authorizationRequestMethod;
        private string _grantCodeQueryStringParameter;
        private string _accessTokenRequestUrl;
        private string _accessTokenRequestMethod;
        private string _accessTokenRequestUrlQueryParameters;
        private string _accessTokenJsonPath;
        private string _accessTokenExpiresInJsonPath;
        private OAuthConfiguration _configuration;
        private string _results;
        private bool _showTokenResults;
        private string _accessTokenExpiresInMode;
        private string _proxyHost;
        private string _proxyUserName;
        private string _proxyPassword;
        private int _proxyPort;

        /// <summary>
        /// Starts with an empty delegate, so the Invoke call in GetToken works even when nothing
        /// has subscribed.
        /// </summary>
        public event EventHandler RequestClose = delegate { };

        /// <summary>
        /// Starts as an empty string rather than null, so the bound field shows blank text before a
        /// configuration is chosen.
        /// </summary>
        private string _authorizationRequestUrl = string.Empty;

        public OAuth2TokenGetterViewModel(string pathToConfigurationFiles, string appKey, string appSecret, ITfDialogService dialogService)
        {
            // The dialog service is stored without a null check; only RemoveHeader uses it.
            _dialogService = dialogService;
            if (pathToConfigurationFiles == null)
                throw new ArgumentNullException("pathToConfigurationFiles");

            if (appKey == null)
                throw new ArgumentNullException("appKey");

            if (appSecret == null)
                throw new ArgumentNullException("appSecret");

            // Trimmed here, and the getters trim again because the setters store input as typed.
            _appKey = appKey.Trim();
            _appSecret = appSecret.Trim();

            AddHeaderCommand = new RelayCommand(AddHeader);
            RemoveHeaderCommand = new RelayCommand<RestRequestHeader>(RemoveHeader);

            // set the default headers
            Headers = new ObservableCollection<RestRequestHeader>
                    {
                        new RestRequestHeader("Accept", "application/json"),
                        new RestRequestHeader("Content-Type", "application/x-www-form-urlencoded")
                    };

            // Configuration stays null until the user selects one. Until then
            // BuildSelectedTokenMessage uses its built-in defaults for the refresh and token-name
            // fields.
            _configurations = new ObservableCollection<OAuthConfiguration>(OAuthConfigurationLoader.LoadConfigurationFiles(pathToConfigurationFiles));
        }

        public ObservableCollection<RestRequestHeader> Headers
        {
            get { return _headers; }
            set
            {
                _headers = value;
                RaisePropertyChanged(() => Headers);
            }
        }

        public RelayCommand AddHeaderCommand { get; private set; }
        public RelayCommand<RestRequestHeader> RemoveHeaderCommand { get; private set; }

        private void AddHeader()
        {
            // Appends a blank header for the user to fill in. The extra notification re-evaluates
            // bindings on the whole collection.
            Headers.Add(new RestRequestHeader());
            RaisePropertyChanged(() => Headers);
        }

        private void RemoveHeader(RestRequestHeader header)
        {
            if (header == null)
                return;

            // The header is removed only when the user answers Yes; any other answer leaves the
            // list unchanged.
            if (_dialogService.ShowMessage("Are you sure you want to remove this header?", "Remove Header?", MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;

            Headers.Remove(header);
            RaisePropertyChanged(() => Headers);
        }

        public string Results
        {
            get { return _results; }
            set
            {
                _results = value;
                RaisePropertyChanged(() => Results);
            }
        }

        public string[] RequestMethods
        {
            // A new array is returned on each read. GetToken compares these exact upper-case
            // strings, so a lower-case "post" would not take the POST path.
            get { return new [] {"POST", "GET"}; } 
        }

        public bool ShowTokenResults
        {
            get { return _showTokenResults; }
            set
            {
                _showTokenResults = value;
                RaisePropertyChanged(() => ShowTokenResults);
            }
        }

        public string AccessTokenRequestMethod
        {
            get { return _accessTokenRequestMethod; }
            set
            {
                _accessTokenRequestMethod = value;
                RaisePropertyChanged(() => AccessTokenRequestMethod);
            }
        }

        public string AccessTokenJsonPath
        {
            get { return _accessTokenJsonPath; }
            set
            {
                _accessTokenJsonPath = value;
                RaisePropertyChanged(() => AccessTokenJsonPath);
            }
        }

        public string AccessTokenExpiresInJsonPath
        {
            get { return _accessTokenExpiresInJsonPath; }
            set
            {
                _accessTokenExpiresInJsonPath = value;
                RaisePropertyChanged(() => AccessTokenExpiresInJsonPath);
            }
        }

        public string AccessTokenExpiresInMode
        {
            get { return _accessTokenExpiresInMode; }
            set
            {
                _accessTokenExpiresInMode = value;
                RaisePropertyChanged(() => AccessTokenExpiresInMode);
            }
        }

        public string AccessTokenRequestUrlQueryParameters
        {
            get { return _accessTokenRequestUrlQueryParameters; }
            set
            {
                _accessTokenRequestUrlQueryParameters = value;
                RaisePropertyChanged(() => AccessTokenRequestUrlQueryParameters);
            }
        }

        public string AccessTokenRequestUrl
        {
            get { return _accessTokenRequestUrl; }
            set
            {
                _accessTokenRequestUrl = value;
                RaisePropertyChanged(() => AccessTokenRequestUrl);
            }
        }

        public OAuthConfiguration Configuration
        {
            get { return _configuration; }
            set
            {
                _configuration = value;
                // Runs before this property's own notification, so the copied fields are already
                // updated when listeners react. The value must not be null, because
                // ChangeConfiguration reads its members directly.
                ChangeConfiguration(value);
                RaisePropertyChanged(() => Configuration);
            }
        }

        public ObservableCollection<OAuthConfiguration> Configurations
        {
            get { return _configurations; }
            set
            {
                _configurations = value;
                RaisePropertyChanged(() => Configurations);
            }
        }

        private void ChangeConfiguration(OAuthConfiguration config)
        {
            // Copies values into the editable properties; later edits do not write back to the
            // configuration. The refresh-token settings are not copied; BuildSelectedTokenMessage
            // reads them from Configuration itself.
            AuthorizationRequestUrl = config.AuthorizationRequestUrl;
            AuthorizationRequestMethod = config.AuthorizationRequestMethod;
            AuthorizationRequestReturnUrl = config.AuthorizationReturnUrl;
            AccessTokenRequestUrl = config.AccessTokenRequestUrl;
            AccessTokenRequestMethod = config.AccessTokenRequestMethod;
            AccessTokenRequestUrlQueryParameters = config.AccessTokenRequestUrlQueryParameters;
            AccessTokenJsonPath = config.AccessTokenJsonToken;
            AccessTokenExpiresInJsonPath = config.AccessTokenExpiresInJsonToken;
            GrantCodeQueryStringParameter = config.GrantCodeQueryStringParameter;
            AccessTokenExpiresInMode = config.AccessTokenExpiresInMode;
        }

        public string AppKey
        {
            // Every read trims, so a value set as " key " is read back as "key".
            get { return _appKey.Trim(); }
            set
            {
                _appKey = value;
                RaisePropertyChanged(() => AppKey);
            }
        }

        public string AppSecret
        {
            get { return _appSecret.Trim(); }
            set
            {
                _appSecret = value;
                RaisePropertyChanged(() => AppSecret);
            }
        }

        public string AuthorizationRequestMethod
        {
            get { return _authorizationRequestMethod; }
            set
            {
                _authorizationRequestMethod = value;
                RaisePropertyChanged(() => AuthorizationRequestMethod);
            }
        }

        public string AuthorizationRequestUrl
        {
            get { return _authorizationRequestUrl; }
            set
            {
                _authorizationRequestUrl = value;
                RaisePropertyChanged(() => AuthorizationRequestUrl);
            }
        }

        public string AuthorizationRequestReturnUrl
        {
            get { return _authorizationRequestReturnUrl; }
            set
            {
                _authorizationRequestReturnUrl = value;
                RaisePropertyChanged(() => AuthorizationRequestReturnUrl);
            }
        }

        public string GrantCodeQueryStringParameter
        {
            get { return _grantCodeQueryStringParameter; }
            set
            {
                _grantCodeQueryStringParameter = value;
                RaisePropertyChanged(() => GrantCodeQueryStringParameter);
            }
        }

        public string ProxyHost
        {
            get { return _proxyHost; }
            set
            {
                // Returns without a notification when the value is unchanged, so rebinding the
                // same host does not fire PropertyChanged.
                if (_proxyHost == value)
                    return;
                _proxyHost = value;
                RaisePropertyChanged("ProxyHost");
            }
        }

        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set
            {
                if (_proxyUserName == value)
                    return;
                _proxyUserName = value;
                RaisePropertyChanged("ProxyUserName");
            }
        }

        public string ProxyPassword
        {
            get { return _proxyPassword; }
            set
            {
                if (_proxyPassword == value)
                    return;
                _proxyPassword = value;
                RaisePropertyChanged("ProxyPassword");
            }
        }

        public int ProxyPort
        {
            get { return _proxyPort; }
            set
            {
                if (_proxyPort == value)
                    return;
                _proxyPort = value;
                RaisePropertyChanged("ProxyPort");
            }
        }
        
        /// <summary>
        /// "{ApiKey}" and "{ApiSecret}" are substituted case-sensitively and URL-encoded, so key
        /// or secret characters reserved in URLs reach the request escaped.
        /// </summary>
        public Uri GetAuthorizationUrl()
        {
            // The result must form an absolute URI, or the Uri constructor throws
            // UriFormatException.
            return new Uri(AuthorizationRequestUrl
                                .Replace("{ApiKey}", Uri.EscapeDataString(AppKey))
                                .Replace("{ApiSecret}", Uri.EscapeDataString(AppSecret))
                );
        } 

        public void GetToken(string code)
        {
            // string.Format with only a format string treats braces left after substitution as
            // format items; any brace not matching a placeholder here makes this throw
            // FormatException. Key and secret are URL-encoded; the grant code is inserted as it
            // came in the redirect's query string, where it is already encoded.
            var queryParameters = string.Format(AccessTokenRequestUrlQueryParameters
                                        .Replace("{ApiKey}", Uri.EscapeDataString(AppKey))
                                        .Replace("{ApiSecret}", Uri.EscapeDataString(AppSecret))
                                        .Replace("{GrantCode}", code));

            HttpWebRequest request;
            // With POST the URL is used bare and the parameters go in the body. GET with no
            // parameters also uses the bare URL. Any other case appends the parameters as a query
            // string.
            if (AccessTokenRequestMethod == "POST" ||
                (AccessTokenRequestMethod == "GET" && string.IsNullOrEmpty(queryParameters)))
            {
                request = WebRequest.Create(AccessTokenRequestUrl) as HttpWebRequest;
            }
            else
            {
                request = WebRequest.Create(string.Format(CultureInfo.InvariantCulture, "{0}?{1}", AccessTokenRequestUrl, queryParameters)) as HttpWebRequest;
            }

            // Setup Proxy if Needed
            if (!string.IsNullOrWhiteSpace(ProxyHost))
            {
                var proxy = new WebProxy(ProxyHost, ProxyPort);

                if (!string.IsNullOrWhiteSpace(ProxyUserName))
                {
                    // Windows allows the username to be entered as domain\username
                    if (ProxyUserName.Contains("\\"))
                    {
                        var userParts = ProxyUserName.Split('\\');
                        proxy.Credentials = new NetworkCredential(userParts[1], ProxyPassword, userParts[0]);
                    }
                    else if (!string.IsNullOrWhiteSpace(ProxyUserName) || !string.IsNullOrWhiteSpace(ProxyPassword))
                    {
                        // A name without a backslash gives credentials with no domain.
                        proxy.Credentials = new NetworkCredential(ProxyUserName, ProxyPassword);
                    }
                }
                request.Proxy = proxy;
            }

            request.Method = AccessTokenRequestMethod;
            // Authentication challenges from the token server itself are answered with the current
            // Windows user's credentials. PreAuthenticate resends them on later requests to the
            // same address.
            request.Credentials = CredentialCache.DefaultCredentials;
            request.AllowWriteStreamBuffering = true;
            request.PreAuthenticate = true;
            request.ServicePoint.Expect100Continue = true;
            // These header values are fixed here, whatever the configuration or the Headers
            // collection holds.
            request.Accept = "application/json"; // always set the accept header
            request.ContentType = "application/x-www-form-urlencoded";
            if (AccessTokenRequestMethod == "POST")
            {
                var postData = Encoding.UTF8.GetBytes(queryParameters);
                // ContentLength must be set before GetRequestStream is called. It is the UTF-8
                // byte count, not the character count, so "é" counts as 2.
                request.ContentLength = postData.Length;
                var stream = request.GetRequestStream();
                stream.Write(postData, 0, postData.Length);
                // Closing the stream ends the body before GetResponse waits for the reply.
                stream.Close();
            }

            // GetResponse throws WebException for error status codes, and that exception leaves
            // GetToken unhandled.
            var response = new JsonTextReader(new StreamReader(request.GetResponse().GetResponseStream()));
            // Deserializing without a target type gives a JObject for a JSON object and a JArray
            // for an array.
            var result = new JsonSerializer().Deserialize(response);

            Results = result.ToString();

            // see if we found the token properties
            if (result.GetType() == typeof(JObject))
            {
                var jObj = (JObject) result;
                // Returns null when no access-token path is set. It throws JsonException when the
                // path matches nothing, and that exception leaves GetToken.
                var tokenMessage = BuildSelectedTokenMessage(jObj);
                if (tokenMessage != null)
                {
                    // send the callback so that the environment can create 
                    // the new connection and then close the form
                    Messenger.Default.Send(tokenMessage);
                    // The dialog closes only after the message has been sent.
                    RequestClose.Invoke(this, null);
                    return;
                }

                // Shows the raw reply so the user can see the fields returned when no token path
                // is configured.
                ShowTokenResults = true;
                Messenger.Default.Send(new TokenResultsReceivedMessage( result.ToString()));
                return;
            }
            
            
            // Same outcome as an object reply without a token path.
            ShowTokenResults = true;
            Messenger.Default.Send(new TokenResultsReceivedMessage(result.ToString()));
        }
        
        private string GetJsonObjectValue(JObject o, string query, string friendlyName)
        {
            // The query is a JSON path such as "data.access_token". ToString on a string value
            // gives its text without quotes; on an object or array it gives JSON text.
            var token = o.SelectToken(query);
            if (token == null)
                throw new JsonException(string.Format(CultureInfo.InvariantCulture, "Could not find property '{0}' used to retrieve the '{1}' value. This indicated a problem with the current configuration file.", query, friendlyName));

            return token.ToString();
        }

        private TokenSelectedMessage BuildSelectedTokenMessage(JObject o)
        {
            // Reads the field behind AccessTokenJsonPath, so a path the user edited after choosing
            // a configuration is the one used.
            if (!string.IsNullOrEmpty(_accessTokenJsonPath))
            {
                var expiresIn = string.Empty;
                var isBearer = false;
                var refreshToken = string.Empty;
                var refreshRequestUrl = string.Empty;
                var refreshTokenRequestUrlQueryParameters = string.Empty;
                // These defaults go into the message when no configuration has been selected.
                var jsonTokenName = "access_token";
                var refreshMethod = Enums.WebRequestMethod.Post;
                var accessToken = GetJsonObjectValue(o, _accessTokenJsonPath, "Access Token");
                
                if (!string.IsNullOrEmpty(_accessTokenExpiresInJsonPath))
                {
                    // Unlike the refresh token below, a configured expiry path that matches
                    // nothing throws instead of being skipped.
                    var ei = GetJsonObjectValue(o, _accessTokenExpiresInJsonPath, "Token Expires In");
                    if (!string.IsNullOrEmpty(ei) && !string.IsNullOrEmpty(_accessTokenExpiresInMode))
                    {
                        switch (_accessTokenExpiresInMode)
                        {
                            case "seconds":
                                expiresIn = DateTime.Now.AddSeconds(Convert.ToDouble(ei)).ToString(CultureInfo.CurrentCulture.DateTimeFormat);
                                break;
                            case "epoch":
                                // The reply is read as seconds since the Unix epoch in UTC and
                                // formatted without conversion to local time. Any mode other than
                                // "seconds" or "epoch" leaves ExpiresIn empty.
                                expiresIn = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(Convert.ToDouble(ei)).ToString(CultureInfo.CurrentCulture.DateTimeFormat);
                                break;
                        }
                    } 
                }

                if (Configuration != null)
                {
                    if (!string.IsNullOrEmpty(Configuration.RefreshTokenJsonPath))
                    {
                        // The refresh token is optional: a path that matches nothing leaves it
                        // empty.
                        var rt = o.SelectToken(Configuration.RefreshTokenJsonPath);
                        if (rt != null)
                            refreshToken = rt.ToString();
                    }

                    refreshRequestUrl = Configuration.RefreshTokenRequestUrl;
                    refreshTokenRequestUrlQueryParameters = Configuration.RefreshTokenRequestUrlQueryParameters;
                    isBearer = Configuration.IsBearerToken;
                    // The message carries the configuration's token path, not the possibly edited
                    // AccessTokenJsonPath property.
                    jsonTokenName = Configuration.AccessTokenJsonToken;
                    // Enum.Parse is case-sensitive. It throws ArgumentNullException when the
                    // method is null and ArgumentException when the name is unknown.
                    refreshMethod = (Enums.WebRequestMethod) Enum.Parse(typeof (Enums.WebRequestMethod), Configuration.RefreshTokenRequestMethod);
                }

                return new TokenSelectedMessage()
                {
                    AccessToken = accessToken,
                    ExpiresIn = expiresIn,
                    IsBearerToken = isBearer,
                    RefreshToken = refreshToken,
                    RefreshTokenRequestUrl = refreshRequestUrl,
                    RefreshTokenRequestUrlQueryParameters = refreshTokenRequestUrlQueryParameters,
                    RefreshTokenRequestMethod = refreshMethod,
                    AccessTokenJsonPath = jsonTokenName
                };
            }

            // Null tells GetToken to show the raw results instead of closing.
            return null;
        }

        public virtual void Close()
        {
            // Raises the same RequestClose event that GetToken raises after sending a token.
            if (RequestClose != null)
                RequestClose.Invoke(this, null);
        }
    }
}
