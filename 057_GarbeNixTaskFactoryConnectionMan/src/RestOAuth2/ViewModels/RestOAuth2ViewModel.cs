/*
 * Backs the OAuth2 REST connection manager editor. The constructor copies settings from the SSIS
 * connection manager's inner RestOAuth2ConnectionManager into fields, and bindable properties let
 * a view edit them with change notifications. GetAccessToken sends a GetTokenDialogMessage, and
 * the chosen token arrives later as a TokenSelectedMessage. Testing the refresh token runs on a
 * BackgroundWorker that pushes proxy values into the connection manager, acquires a connection and
 * shows the response. Save validates, writes every setting back by property name and raises
 * RequestClose; Save and Close both unregister from the messenger first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Web;
using System.Windows.Controls;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Views;
using GarbeNix.TaskFactory.Models;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels
{
    public class RestOAuth2ViewModel : BaseViewModel
    {
        /// <summary>
        /// The SSIS connection manager: its InnerObject supplies the starting values, and Save and
        /// the test worker write to its Properties collection by string name.
        /// </summary>
        readonly ConnectionManager _connectionManager;
        /// <summary>
        /// Shows messages and the file picker, and is handed to every header editor this class
        /// builds.
        /// </summary>
        readonly ITfDialogService _dialogService;

        /// <summary>
        /// Start empty rather than null because ReplacePlaceholders and Save call Trim on them;
        /// LoadProperties replaces them with whatever the connection manager returns.
        /// </summary>
        string _apiKey  = string.Empty;
        string _apiSecret = string.Empty;
        string _token   = string.Empty;

        bool _isBearerToken;

        RelayCommand _closeCommand;

        /// <summary>
        /// Set by TestRefreshToken and cleared in the completed handler; the test command's
        /// can-execute check reads it.
        /// </summary>
        bool _isRunningTestConnection;
        /// <summary>
        /// One worker is created and reused for every test run; BackgroundWorker throws if
        /// RunWorkerAsync is called while it is still busy.
        /// </summary>
        readonly BackgroundWorker _testRefreshTokenWorker = new BackgroundWorker();
        OAuthHeaderEditorViewModel _headerEditorViewModel;
        ProxyEditorViewModel       _proxyEditorViewModel;

        string _accessTokenExpirationDate;
        Enums.ApiReturnFormat _apiReturnResultsFormat;
        List<ListItem> _apiReturnResultsFormats;
        List<ListItem> _httpMethods;
        OAuthHeaderEditorViewModel _refreshTokenHeaderEditorViewModel;
        string _refreshToken = string.Empty;
        string _refreshTokenRequestUrl = string.Empty;
        Enums.WebRequestMethod _refreshTokenHttpMethod;
        string _refreshTokenRequestParameters = string.Empty;
        string _accessTokenJsonPath = string.Empty;
        string _refreshTokenResults = string.Empty;
        string _configurationFilePath;


        /// <summary>
        /// Starts with an empty handler, so raising it never meets a null delegate even when no
        /// view has subscribed.
        /// </summary>
        public event EventHandler RequestClose = (d, e) => { };

        /// <summary>
        /// Order matters: the token subscription and commands exist before LoadProperties fills the
        /// fields, and the worker handlers are attached before any test can run. If the inner
        /// object is not a RestOAuth2ConnectionManager, LoadProperties returns early and the proxy
        /// and header editors stay null.
        /// </summary>
        public RestOAuth2ViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
        {
            _connectionManager = connectionManager;
            _dialogService = dialogService;

            Messenger.Default.Register<TokenSelectedMessage>(this, OnTokenSelectedMessage);

            SaveCommand = new RelayCommand(Save);
            // The second argument is the can-execute check, true only while no test is running.
            TestRefreshTokenCommand = new RelayCommand(TestRefreshToken, IsRunningTestConnection);
            GetAccessTokenCommand = new RelayCommand(GetAccessToken);
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);

            LoadProperties(connectionManager);

            InitializeTestConnectionWorker();
            

        }

        /// <summary>
        /// Applies a token chosen in the token dialog. Key and secret are replaced only when the
        /// message carries non-empty values, so a key typed by the user survives a message that
        /// omits it. Header editors are rebuilt only when the message supplies header lists.
        /// </summary>
        void OnTokenSelectedMessage(TokenSelectedMessage obj)
        {
            this.AccessToken = obj.AccessToken;
            this.AccessTokenExpirationDate = obj.ExpiresIn;
            this.IsBearerToken = obj.IsBearerToken;
            this.RefreshToken = obj.RefreshToken;
            this.RefreshTokenRequestParameters = obj.RefreshTokenRequestUrlQueryParameters;
            this.RefreshTokenRequestUrl = obj.RefreshTokenRequestUrl;
            this.RefreshTokenHttpMethod = obj.RefreshTokenRequestMethod;
            this.AccessTokenJsonPath = obj.AccessTokenJsonPath;
            this.RefreshTokenHttpMethod = obj.RefreshTokenRequestMethod;
            ApiKey = !string.IsNullOrEmpty(obj.ApiKey) ? obj.ApiKey : ApiKey;
            ApiSecret = !string.IsNullOrEmpty(obj.ApiSecret) ? obj.ApiSecret : ApiSecret;

            if (obj.RefreshTokenHeaders != null)
            {
                // A new editor replaces the old one, discarding unsaved header edits; the property
                // setter tells the view about the swap.
                this.RefreshTokenHeadersViewModel = new OAuthHeaderEditorViewModel(obj.RefreshTokenHeaders, _dialogService);
            }

            if (obj.Headers != null)
            {
                this.HeadersViewModel = new OAuthHeaderEditorViewModel(obj.Headers, _dialogService);
            }


        }

        /// <summary>
        /// Called once from the constructor; attaching the handlers a second time would run each
        /// test twice.
        /// </summary>
        void InitializeTestConnectionWorker()
        {
            _testRefreshTokenWorker.DoWork += testConnectionWorker_DoWork;
            _testRefreshTokenWorker.RunWorkerCompleted += testConnectionWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// BackgroundWorker raises this on the thread that started it when that thread has a
        /// synchronization context, so setting the bound RefreshTokenResults here updates the view.
        /// The running flag is cleared first so another test can start even after a failure.
        /// e.Result stays null when DoWork returned early or the request failed with a non-200
        /// status.
        /// </summary>
        void testConnectionWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _isRunningTestConnection = false;

            if (e.Error != null)
            {
                this._dialogService.ShowMessage(e.Error.Message, "Error");
            }

            if (e.Result != null)
            {
                this.RefreshTokenResults = e.Result.ToString();
            }

        }

        /// <summary>
        /// Runs on a worker thread. It sets SkipRefreshToken to true and copies the editor's proxy
        /// values into the connection manager before calling AcquireConnection; Save sets
        /// SkipRefreshToken back to false.
        /// </summary>
        void testConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                this._connectionManager.Properties["SkipRefreshToken"].SetValue(this._connectionManager, true);
                this._connectionManager.Properties["ProxyHost"].SetValue(this._connectionManager, ProxyEditorViewModel.ProxyHost);
                this._connectionManager.Properties["ProxyPort"].SetValue(this._connectionManager, ProxyEditorViewModel.ProxyPort);
                this._connectionManager.Properties["ProxyUserName"].SetValue(this._connectionManager, ProxyEditorViewModel.ProxyUserName);
                this._connectionManager.Properties["ProxyPassword"].SetValue(this._connectionManager,ProxyEditorViewModel.ProxyPassword);
                this._connectionManager.Properties["ProxyAuthorizationScheme"].SetValue(this._connectionManager, this.ProxyEditorViewModel.ProxyAuthorizationScheme);

                // The as cast turns both a null connection and one of another type into null,
                // which leads to the message below and an early return with no result.
                RestOAuth2Connection connection = this._connectionManager.AcquireConnection(null) as RestOAuth2Connection;

                if (connection == null)
                {
                    _dialogService.ShowMessage("Could not acquire connection. If you have previously setup the settings for a refresh token and saved the settings, you may need to make your changes, save them and reopen the connection manager editor to test the changes.", "Could not run AcquireConnection.");
                    return;
                }

                // The connection takes the refresh token headers, not the general headers; the
                // null-conditional leaves Headers null when the editor has no list.
                connection.ApiReturnFormat = this.ApiReturnResultsFormat;
                connection.Headers         = this._refreshTokenHeaderEditorViewModel.Headers?.ToList();

                // Proxy values are copied onto the connection only when a host is entered; with an
                // empty host the connection keeps its own proxy settings.
                if (!String.IsNullOrEmpty(this.ProxyEditorViewModel.ProxyHost))
                {
                    connection.ProxyHost                 = this.ProxyEditorViewModel.ProxyHost;
                    connection.ProxyPort                 = this.ProxyEditorViewModel.ProxyPort;
                    connection.ProxyUserName             = this.ProxyEditorViewModel.ProxyUserName;
                    connection.ProxyPassword             = this.ProxyEditorViewModel.ProxyPassword;
                    connection.ProxyAuthenticationScheme = this.ProxyEditorViewModel.ProxyAuthorizationScheme;
                }

                try
                {
                    // Stays empty when no path is entered, so the request is then sent with an
                    // empty extraction path.
                    string jsonPath = string.Empty;

                    if (!string.IsNullOrEmpty(this.AccessTokenJsonPath))
                    {
                        // In RegEx mode the pattern and the group index are joined with the ~::~
                        // separator, e.g. pattern "t=(.*)" with index 1 gives "t=(.*)~::~1"; in
                        // other modes the path is passed unchanged.
                        jsonPath = this.ApiReturnResultsFormat == Enums.ApiReturnFormat.RegEx ? string.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", this.AccessTokenJsonPath, "~::~", this.AccessTokenRegexGroupIndex) : string.IsNullOrEmpty(AccessTokenJsonPath) ? "access_token" : this.AccessTokenJsonPath;
                    }

                    // The URL and the parameters have their placeholders filled with escaped
                    // values first, while the refresh token itself is passed as entered. The
                    // returned value becomes e.Result for the completed handler.
                    e.Result = connection.GetRefreshAccessToken(ReplacePlaceholders(this.RefreshTokenRequestUrl), ReplacePlaceholders(this.RefreshTokenRequestParameters), jsonPath, this.RefreshToken, this.RefreshTokenHttpMethod);
                }
                catch (Exception ex)
                {

                    // A non-200 last status is shown with its code and message and then swallowed,
                    // leaving no result. With status 200 the exception is rethrown to the outer
                    // catch, which shows a generic message instead.
                    if (connection.LastStatus != 200)
                    {
                        this._dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "An error occurred while trying to get the refresh token. Http Status Code Returned {0}. Http Status Error Message {1}. Error message {2}", connection.LastStatus, connection.LastStatusMessage, ex.Message), "Refresh Token Failed.");
                    }
                    else
                    {
                        throw;
                    }

                }

                // Reached after a successful call or after a handled non-200 failure.
                this._connectionManager.ReleaseConnection(connection);
            }
            catch (Exception ex)
            {
                // Exceptions from the steps above end here instead of arriving in the completed
                // handler's Error.
                this._dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Refresh token failed. Error was '{0}'", ex.Message), "Refresh Token failed");
            }

        }

        /// <summary>
        /// Fills the {ApiKey}, {ApiSecret} and {RefreshToken} placeholders with trimmed, URL-encoded
        /// values. All three properties must be non-null or Trim throws. For example,
        /// "client_id={ApiKey}" with key " a+b " becomes "client_id=a%2Bb".
        /// </summary>
        string ReplacePlaceholders(string refreshTokenRequestParameters)
        {
            return refreshTokenRequestParameters.Replace("{ApiKey}", Uri.EscapeDataString(this.ApiKey.Trim())).Replace("{ApiSecret}", Uri.EscapeDataString(this.ApiSecret.Trim())).Replace("{RefreshToken}", Uri.EscapeDataString(this.RefreshToken.Trim()));
        }

        /// <summary>
        /// Copies settings from the inner RestOAuth2ConnectionManager. Most values go straight into
        /// backing fields, so no change notifications fire during construction; the API secret and
        /// the proxy password come from getter methods. Headers are copied into new Header objects
        /// in new lists, so edits in the UI leave the connection manager's lists alone until Save
        /// writes them back.
        /// </summary>
        void LoadProperties(ConnectionManager connectionManager)
        {

            // If the inner object is another type, the method returns early and the field
            // initializer defaults remain.
            RestOAuth2ConnectionManager.RestOAuth2ConnectionManager restConnection = connectionManager.InnerObject as RestOAuth2ConnectionManager.RestOAuth2ConnectionManager;

            if (restConnection == null)
            {
                return; 
            }

            _apiSecret = restConnection.GetApiSecret();

            _apiKey                              = restConnection.ApiKey;
            _token                               = restConnection.AccessToken;
            _apiReturnResultsFormat              = restConnection.ApiReturnFormat;
            _accessTokenExpirationDate           = restConnection.AccessTokenExpirationDate;
            _isBearerToken                       = restConnection.IsBearerToken;
            _refreshToken                        = restConnection.RefreshToken;
            _refreshTokenRequestUrl              = restConnection.RefreshTokenRequestUrl;
            _refreshTokenRequestParameters       = restConnection.RefreshTokenRequestParameters;
            _accessTokenJsonPath                 = restConnection.AccessTokenJsonPath;
            this.AccessTokenRegexGroupIndex      = restConnection.AccessTokenRegexGroupIndex;
            this.RefreshTokenHttpMethod          = restConnection.RefreshTokenHttpMethod;
            this.ConfigurationFilePath           = restConnection.ConfigurationFilePath;
            this._proxyEditorViewModel           = new ProxyEditorViewModel(restConnection.ProxyHost, restConnection.ProxyUserName, restConnection.GetProxyPassword(), restConnection.ProxyPort, restConnection.ProxyAuthorizationScheme);
            // The null-conditional passes null to the editor when the connection manager has no
            // headers.
            this._headerEditorViewModel          = new OAuthHeaderEditorViewModel(restConnection.Headers?.Select(x => new Header() { Name = x.Name, Value = x.Value }).ToList(), this._dialogService);
            this._refreshTokenHeaderEditorViewModel= new OAuthHeaderEditorViewModel(restConnection.RefreshTokenHeaders?.Select(x => new Header() { Name = x.Name, Value = x.Value }).ToList(), this._dialogService);

        }

        /// <summary>
        /// Replacing this editor raises a change notification, so a view bound to it is told
        /// when a token message swaps it.
        /// </summary>
        public OAuthHeaderEditorViewModel RefreshTokenHeadersViewModel
        {
            get { return this._refreshTokenHeaderEditorViewModel; }
            set { this._refreshTokenHeaderEditorViewModel = value; RaisePropertyChanged(() => RefreshTokenHeadersViewModel); }
        }

        public OAuthHeaderEditorViewModel HeadersViewModel
        {
            get { return this._headerEditorViewModel; }
            set { this._headerEditorViewModel = value; RaisePropertyChanged(() => HeadersViewModel); }
        }

        public ProxyEditorViewModel ProxyEditorViewModel
        {
            get { return this._proxyEditorViewModel; }
            set
            {
                _proxyEditorViewModel = value;
            }
        }

        /// <summary>
        /// Holds the text of the test response, set by the worker's completed handler.
        /// </summary>
        public string RefreshTokenResults
        {
            get { return _refreshTokenResults; }
            set
            {
                _refreshTokenResults = value;
                RaisePropertyChanged(() => RefreshTokenResults);

            }
        }

        public bool IsBearerToken
        {
            get { return _isBearerToken; }
            set
            {
                _isBearerToken = value;
                RaisePropertyChanged(() => IsBearerToken);
            }
        }

        public string ApiKey
        {
            get
            {
                return _apiKey;
            }
            set
            {
                _apiKey = value;
                RaisePropertyChanged(() => ApiKey);
            }
        }

        public string ApiSecret
        {
            get { return _apiSecret; }
            set
            {
                _apiSecret = value;
                RaisePropertyChanged(() => ApiSecret);
            }
        }

        public string RefreshToken
        {
            get { return _refreshToken; }
            set
            {
                _refreshToken = value;
                RaisePropertyChanged(() => RefreshToken);
            }
        }

        /// <summary>
        /// Built from the WebRequestMethod enum on first read, then cached.
        /// </summary>
        public List<ListItem> HttpMethods
        {
            get { return _httpMethods ?? (_httpMethods = GetListOfItemsFromEnum(typeof(Enums.WebRequestMethod))); }
        }

        /// <summary>
        /// Also notifies IsPostDataVisible, which is derived from this value, so the post data
        /// field updates when the method changes.
        /// </summary>
        public Enums.WebRequestMethod RefreshTokenHttpMethod
        {
            get { return _refreshTokenHttpMethod; }
            set
            {
                _refreshTokenHttpMethod = value;
                RaisePropertyChanged(()=>RefreshTokenHttpMethod);
                RaisePropertyChanged(()=>IsPostDataVisible);
            }
        }

        /// <summary>
        /// True for Post and Put, false for every other method.
        /// </summary>
        public bool IsPostDataVisible { get { return this.RefreshTokenHttpMethod == Enums.WebRequestMethod.Post || RefreshTokenHttpMethod == Enums.WebRequestMethod.Put; } }

        public string RefreshTokenRequestUrl
        {
            get { return _refreshTokenRequestUrl; }
            set
            {
                _refreshTokenRequestUrl = value;
                RaisePropertyChanged(()=>RefreshTokenRequestUrl);
            }
        }

        public string AccessTokenJsonPath
        {
            get { return _accessTokenJsonPath; }
            set
            {
                _accessTokenJsonPath = value;
                RaisePropertyChanged(()=> AccessTokenJsonPath);
            }
        }

        /// <summary>
        /// RegEx mode relabels the path field as a pattern; every other format shows it as a path.
        /// </summary>
        public string AccessTokenPathLabel
        {
            get { return this.ApiReturnResultsFormat != Enums.ApiReturnFormat.RegEx ? "Access Token Path" : "RegEx Pattern"; }
        }

        /// <summary>
        /// True only in RegEx mode; the format setter raises its change notification.
        /// </summary>
        public bool IsApiFormatString { get { return this.ApiReturnResultsFormat == Enums.ApiReturnFormat.RegEx; } }

        /// <summary>
        /// An auto-property with no change notification. Testing appends it after the RegEx
        /// pattern, and Save stores it with the other settings.
        /// </summary>
        public int AccessTokenRegexGroupIndex
        {
            get; set;
        }

        /// <summary>
        /// Also notifies IsApiFormatString so that bindings to it follow the format.
        /// </summary>
        public Enums.ApiReturnFormat ApiReturnResultsFormat
        {
            get { return _apiReturnResultsFormat; }
            set
            {
                _apiReturnResultsFormat = value;
                RaisePropertyChanged(()=>ApiReturnResultsFormat);
                RaisePropertyChanged(()=>IsApiFormatString);
            }
        }

        /// <summary>
        /// Built once from the ApiReturnFormat enum on first read, like HttpMethods.
        /// </summary>
        public List<ListItem> ApiReturnResultsFormats
        {
            get
            {
                if (_apiReturnResultsFormats == null)
                {
                    _apiReturnResultsFormats = this.GetListOfItemsFromEnum(typeof (Enums.ApiReturnFormat));
                }

                return _apiReturnResultsFormats;
            }
        }

        public string RefreshTokenRequestParameters
        {
            get
            {
                return _refreshTokenRequestParameters;
            }
            set
            {
                _refreshTokenRequestParameters = value;
                RaisePropertyChanged(()=> RefreshTokenRequestParameters);
            }
        }

        public string AccessToken
        {
            get { return _token; }
            set
            {
                _token = value;
                RaisePropertyChanged(()=>AccessToken);
            }
        }

        public string AccessTokenExpirationDate
        {
            get { return _accessTokenExpirationDate; }
            set
            {
                _accessTokenExpirationDate = value;
                RaisePropertyChanged(()=>AccessTokenExpirationDate);
            }
        }

        public string ConfigurationFilePath
        {
            get { return _configurationFilePath; }
            set
            {
                _configurationFilePath = value;
                RaisePropertyChanged(()=>ConfigurationFilePath);
            }
        }

        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// Opens the picker in the current file's folder, or in the user's documents folder when no
        /// path is set. A cancelled dialog changes nothing. Otherwise the path is stored, the
        /// configuration is loaded, and if it declares parameters a GetParameterValuesMessage is
        /// sent.
        /// </summary>
        public void ChooseFile(string currentPath)
        {
            var path = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            if (!string.IsNullOrEmpty(currentPath))
            {
                // For a bare file name GetDirectoryName returns an empty string, and that empty
                // string becomes the start folder.
                path = Path.GetDirectoryName(currentPath);
            }

            var filename = this._dialogService.OpenFileDialog("Configuration Files (*.config)|*.config", path, true);

            if (string.IsNullOrEmpty(filename)) return;

            // Stored before loading, so the path stays set even when loading fails.
            this.ConfigurationFilePath = filename;
            

            try
            {
                
                RestConnectionConfiguration configuration = RestConnectionConfigurationLoaderFactory.GetLoader(RestConnectionType.OAuth2).LoadConfiguration(filename);

                if (configuration.Parameters != null && configuration.Parameters.Any())
                {
                    try
                    {
                        // The catch unwraps a TargetInvocationException so the dialog shows the
                        // inner error's message; other exception types go to the outer catch.
                        Messenger.Default.Send(new GetParameterValuesMessage(configuration));
                    }
                    catch (TargetInvocationException ex)
                    {
                        var baseException = ex.InnerException;

                        _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not get the parameters. Error was '{0}'",
                            baseException.Message), "Error opening Access Token UI");
                    }

                    return;
                }

            }
            catch (Exception ex)
            {
                // Handles any load failure, and any exception from the send other than
                // TargetInvocationException, under one generic title.
                _dialogService.ShowMessage(ex.Message, "Could not load configuration.");
            }
        }

        /// <summary>
        /// Sets the running flag before starting the worker, so the can-execute check already
        /// reports false while the work is queued.
        /// </summary>
        void TestRefreshToken()
        {
            _isRunningTestConnection = true;

            this._testRefreshTokenWorker.RunWorkerAsync();

        }

        public ICommand TestRefreshTokenCommand { get; private set; }

        /// <summary>
        /// Returns the inverse of the running flag, so a true result lets the test command execute.
        /// </summary>
        bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        /// <summary>
        /// Requires an API key but allows an empty secret, then asks the GetTokenDialogMessage
        /// handler to open the token dialog. The result comes back later as a TokenSelectedMessage
        /// to the handler registered in the constructor.
        /// </summary>
        public void GetAccessToken()
        {
            if (string.IsNullOrEmpty(ApiKey))
            {
                _dialogService.ShowMessage("You must enter an App Key before getting the Access Token", "Please Enter An Api Key");
                return;
            }

            try
            {
                Messenger.Default.Send(new GetTokenDialogMessage(ApiKey, ApiSecret));
            }
            catch (TargetInvocationException ex)
            {
                var baseException = ex.InnerException;

                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not get access token. Error was '{0}'",
                    baseException.Message), "Error opening Access Token UI");
            }
        }

        public ICommand GetAccessTokenCommand { get; private set; }


        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Only the access token is required. Each failed rule appends a line, so an empty string
        /// means the input is valid.
        /// </summary>
        string Validate()
        {
            var validation = String.Empty;

            if (String.IsNullOrEmpty(this.AccessToken)) validation += "Please enter a value for the Access Token.\n";

            return validation;
        }


        /// <summary>
        /// Writes every setting back to the connection manager by property name, trimming text
        /// values. Trim throws on a null value; the catch then shows the error and keeps the editor
        /// open, because RequestClose is raised only after all writes.
        /// </summary>
        void Save()
        {
            try
            {
                var validation = this.Validate();
                
                if (!String.IsNullOrEmpty(validation))
                {
                    this._dialogService.ShowMessage(validation, "Validation failed.");
                    return;
                }

                _connectionManager.Properties["AccessTokenExpirationDate"].SetValue(_connectionManager, AccessTokenExpirationDate);
                // Key, secret and tokens are trimmed before saving, the same trimming
                // ReplacePlaceholders applies when testing.
                _connectionManager.Properties["ApiKey"].SetValue(_connectionManager, this.ApiKey.Trim());
                _connectionManager.Properties["ApiSecret"].SetValue(_connectionManager, this.ApiSecret.Trim());
                _connectionManager.Properties["AccessToken"].SetValue(_connectionManager, this.AccessToken.Trim());
                _connectionManager.Properties["IsBearerToken"].SetValue(_connectionManager, this.IsBearerToken);
                _connectionManager.Properties["RefreshToken"].SetValue(_connectionManager, this.RefreshToken.Trim());
                _connectionManager.Properties["RefreshTokenRequestUrl"].SetValue(_connectionManager, this.RefreshTokenRequestUrl.Trim());
                _connectionManager.Properties["RefreshTokenRequestParameters"].SetValue(_connectionManager, this.RefreshTokenRequestParameters.Trim());
                _connectionManager.Properties["AccessTokenJsonPath"].SetValue(_connectionManager, this.AccessTokenJsonPath.Trim());
                _connectionManager.Properties["ApiReturnFormat"].SetValue(_connectionManager, this.ApiReturnResultsFormat);
                _connectionManager.Properties["ProxyHost"].SetValue(_connectionManager, _proxyEditorViewModel.ProxyHost.Trim());
                _connectionManager.Properties["ProxyPort"].SetValue(_connectionManager, _proxyEditorViewModel.ProxyPort);
                _connectionManager.Properties["ProxyPassword"].SetValue(_connectionManager, _proxyEditorViewModel.ProxyPassword.Trim());
                _connectionManager.Properties["ProxyUserName"].SetValue(_connectionManager, _proxyEditorViewModel.ProxyUserName.Trim());
                this._connectionManager.Properties["ProxyAuthorizationScheme"].SetValue(this._connectionManager, this._proxyEditorViewModel.ProxyAuthorizationScheme);
                // Header lists are saved as new lists built from the editors' collections.
                this._connectionManager.Properties["Headers"].SetValue(this._connectionManager, this._headerEditorViewModel.Headers.ToList());
                this._connectionManager.Properties["RefreshTokenHeaders"].SetValue(this._connectionManager, this._refreshTokenHeaderEditorViewModel.Headers.ToList());
                this._connectionManager.Properties["ConfigurationFilePath"].SetValue(this._connectionManager, this.ConfigurationFilePath);
                this._connectionManager.Properties["RefreshTokenHttpMethod"].SetValue(this._connectionManager, this.RefreshTokenHttpMethod);
                // Reset here because the refresh token test sets it to true.
                this._connectionManager.Properties["SkipRefreshToken"].SetValue(this._connectionManager, false);
                this._connectionManager.Properties["AccessTokenRegexGroupIndex"].SetValue(this._connectionManager, this.AccessTokenRegexGroupIndex);

                // Unregisters before closing so a later token message cannot update this closed
                // editor.
                Messenger.Default.Unregister<TokenSelectedMessage>(this, OnTokenSelectedMessage);
                RequestClose(this, null);
            }
            catch (Exception ex)
            {
                this._dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        /// <summary>
        /// Created on first access and cached; CanClose always allows closing.
        /// </summary>
        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        /// <summary>
        /// Because RequestClose starts with an empty handler, the null check passes, so this
        /// unregisters the token handler and raises the event.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                Messenger.Default.Unregister<TokenSelectedMessage>(this, OnTokenSelectedMessage);
                RequestClose(this, null);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }
    }
}
