/*
 * View model for the social OAuth connection manager editor. The constructor copies stored
 * settings from the inner SocialOAuthConnectionManager into backing fields, and bindings then edit
 * them through properties that raise change notifications. SaveCommand validates the fields,
 * writes them back through the connection manager's Properties collection and raises RequestClose;
 * CloseCommand closes without saving. TestConnectionCommand authenticates on a BackgroundWorker.
 * For Facebook, GetFacebookTokenCommand sends an OpenFacebookDialogMessage over the default
 * Messenger, and the FacebookCodeReceivedMessage handler turns the returned code into the Token.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Net;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using ConnectionType = GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth.SocialOAuthConnectionFactory.ConnectionTypeEnum;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    public class SocialOAuthViewModel : ViewModelBase
    {
        #region Backing Fields

        private readonly ConnectionManager _connectionManager;
        private readonly ITfDialogService _dialogService;

        /// <summary>
        /// Text fields start out empty rather than null, so the IsNullOrEmpty checks in Validate
        /// and GetFacebookToken see blank values when LoadProperties returns early.
        /// </summary>
        private string _apiKey = string.Empty;
        private string _apiSecret = "";
        private string _token = string.Empty;
        private string _tokenSecret = string.Empty;
        private string _authenticationUrl = string.Empty;

        private bool _useProxy;
        private string _proxyUserName = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _proxyHost = string.Empty;
        private int _proxyPort;
        private List<ListItem> _connectionTypes;
        /// <summary>
        /// Twitter remains the selected type when the inner object is not a
        /// SocialOAuthConnectionManager, because LoadProperties then leaves this field untouched.
        /// </summary>
        private ConnectionType _connectionType = ConnectionType.Twitter;
        private RelayCommand _closeCommand;
        /// <summary>
        /// This flag is true from TestConnection until RunWorkerCompleted, and the test command's
        /// can-execute delegate reads its inverse.
        /// </summary>
        private bool _isRunningTestConnection;

        /// <summary>
        /// There is a single worker per view model, and RunWorkerAsync on a busy BackgroundWorker
        /// throws InvalidOperationException, so the busy flag has to keep the test command disabled
        /// while a test runs.
        /// </summary>
        private readonly BackgroundWorker _testConnectionWorker = new BackgroundWorker();
        private string _permissions;

        #endregion Backing Fields

        #region Constructors

        public SocialOAuthViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
        {
            _connectionManager = connectionManager;
            _dialogService = dialogService;

            // The default Messenger keeps this registration until Save or Close unregisters it.
            // Until then, every FacebookCodeReceivedMessage sent reaches OnFacebookCodeReceived.
            Messenger.Default.Register<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            SaveCommand = new RelayCommand(Save);
            // IsRunningTestConnection serves as the can-execute delegate and returns true only
            // while no test is running.
            TestConnectionCommand = new RelayCommand(TestConnection, IsRunningTestConnection);
            GetFacebookTokenCommand = new RelayCommand(GetFacebookToken);

            // Loading runs after the commands exist and before the worker events are wired. It
            // fills the backing fields directly, so no change events fire and the
            // AuthenticationUrl reset in the ConnectionType setter is bypassed, which keeps the
            // stored URL.
            LoadProperties(connectionManager);
            InitializeTestConnectionWorker();
        }

        /// <summary>
        /// Exchanges the received code for an access token using the current ApiKey and ApiSecret.
        /// The result is assigned through Token so bound views update. On any failure a message is
        /// shown and Token keeps its old value.
        /// </summary>
        private void OnFacebookCodeReceived(FacebookCodeReceivedMessage obj)
        {
            try
            {
                // The factory's Facebook connection is cast to ICodeToToken; if it does not
                // implement that interface, the cast throws and the catch below reports it.
                var facebook = (ICodeToToken)SocialOAuthConnectionFactory.GetConnection(ConnectionType.Facebook);

                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    // A non-empty ProxyHost on its own switches the proxy on, and the port, user
                    // name and password are used as entered.
                    var proxy = new WebProxy(ProxyHost, ProxyPort)
                    {
                        Credentials = new NetworkCredential
                        {
                            UserName = ProxyUserName,
                            Password = ProxyPassword
                        }
                    };
                    ((ISocialConnection)facebook).Proxy = proxy;
                }

                var accessToken = facebook.TurnCodeIntoToken(obj.Code, ApiKey, ApiSecret);

                Token = accessToken;
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("Could not create Facebook token. Error was '{0}'", ex.Message),
                                           "Could not retrieve Facebook token.");
            }
        }

        #endregion Constructors

        #region Methods

        private void InitializeTestConnectionWorker()
        {
            _testConnectionWorker.DoWork += TestConnectionWorker_DoWork;
            _testConnectionWorker.RunWorkerCompleted += TestConnectionWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// Clears the busy flag so the test command can run again. DoWork catches its own
        /// exceptions, so e.Error is set only when something escapes that catch.
        /// </summary>
        private void TestConnectionWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _isRunningTestConnection = false;
            if (e.Error != null)
            {
                _dialogService.ShowMessage(e.Error.Message, "Error");
            }
        }

        /// <summary>
        /// Runs on the worker thread. It builds a fresh connection for the selected ConnectionType,
        /// gives it the current AuthenticationUrl and the proxy when ProxyHost is set, and then
        /// authenticates with all four credentials. Both success and failure are reported here
        /// through the dialog service rather than through the completed event.
        /// </summary>
        private void TestConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                var connection = SocialOAuthConnectionFactory.GetConnection(ConnectionType);
                connection.AuthenticationUri = AuthenticationUrl;
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    var proxy = new WebProxy(ProxyHost, ProxyPort)
                    {
                        Credentials = new NetworkCredential
                        {
                            UserName = ProxyUserName,
                            Password = ProxyPassword
                        }
                    };
                    connection.Proxy = proxy;
                }
                // The success message is shown only if Authenticate returns without throwing; any
                // exception it throws is shown as an authentication failure.
                connection.Authenticate(ApiKey, ApiSecret, Token, TokenSecret);
                _dialogService.ShowMessage("Connection Succeeded!", "Success!");
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("Authentication failed. Error was '{0}'", ex.Message),
                                           "Authentication failed");
            }
        }

        #endregion Methods

        /// <summary>
        /// Copies the stored values into the backing fields. If the inner object is not a
        /// SocialOAuthConnectionManager, every field keeps its initial value. The three secrets are
        /// read through getter methods and everything else through properties, and _useProxy is not
        /// set here, so it starts false.
        /// </summary>
        private void LoadProperties(ConnectionManager connectionManager)
        {
            var conn = connectionManager.InnerObject as SocialOAuthConnectionManager;
            if (ReferenceEquals(conn, null)) return;

            _connectionType = conn.ConnectionType;
            _apiSecret = conn.GetApiSecret();
            _apiKey = conn.ApiKey;
            _token = conn.Token;
            _tokenSecret = conn.GetTokenSecret();
            _authenticationUrl = conn.AuthenticationUrl;
            _proxyUserName = conn.ProxyUserName;
            _proxyPassword = conn.GetProxyPassword();
            _proxyHost = conn.ProxyHost;
            _proxyPort = conn.ProxyPort;
            _permissions = conn.Permissions;
        }

        #region Properties

        /// <summary>
        /// Read-only flags derived from _connectionType. The ConnectionType setter raises change
        /// notifications for both, since neither has a setter of its own.
        /// </summary>
        public bool IsFacebookSelected
        {
            get { return _connectionType == ConnectionType.Facebook; }
        }

        public bool IsFacebookNotSelected
        {
            get { return !IsFacebookSelected; }
        }

        /// <summary>
        /// Sets and gets the ProxyHost property.. 
        /// </summary>
        public string ProxyHost
        {
            get
            {
                return _proxyHost;
            }
            set
            {
                _proxyHost = value;
                RaisePropertyChanged(() => ProxyHost);
            }
        }

        /// <summary>
        /// 
        /// Sets and gets the ProxyPort property.. 
        /// </summary>
        public int ProxyPort
        {
            get
            {
                return _proxyPort;
            }
            set
            {
                _proxyPort = value;
                RaisePropertyChanged(() => ProxyPort);
            }
        }

        /// <summary>
        /// 
        /// Sets and gets the UseProxy property.. 
        /// </summary>
        public bool UseProxy
        {
            get
            {
                return _useProxy;
            }
            set
            {
                _useProxy = value;
                RaisePropertyChanged(() => UseProxy);
            }
        }

        /// <summary>
        /// 
        /// Sets and gets the ProxyPassword property.. 
        /// </summary>
        public string ProxyPassword
        {
            get
            {
                return _proxyPassword;
            }
            set
            {
                _proxyPassword = value;
                RaisePropertyChanged(() => ProxyPassword);
            }
        }

        /// <summary>
        /// 
        /// Sets and gets the ProxyUserName property.. 
        /// </summary>
        public string ProxyUserName
        {
            get
            {
                return _proxyUserName;
            }
            set
            {
                _proxyUserName = value;
                RaisePropertyChanged(() => ProxyUserName);
            }
        }

        /// <summary>
        /// 
        /// Sets and gets the AuthenticationUrl property.. 
        /// </summary>
        public string AuthenticationUrl
        {
            get
            {
                return _authenticationUrl;
            }
            set
            {
                _authenticationUrl = value;
                RaisePropertyChanged(() => AuthenticationUrl);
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
            get
            {
                return _apiSecret;
            }
            set
            {
                _apiSecret = value;
                RaisePropertyChanged(() => ApiSecret);
            }
        }

        public string Token
        {
            get
            {
                return _token;
            }
            set
            {
                _token = value;
                RaisePropertyChanged(() => Token);
            }
        }

        public string TokenSecret
        {
            get
            {
                return _tokenSecret;
            }
            set
            {
                _tokenSecret = value;
                RaisePropertyChanged(() => TokenSecret);
            }
        }

        /// <summary>
        /// Permissions goes into the Facebook dialog request and is saved; its setter only stores
        /// the value.
        /// </summary>
        public string Permissions
        {
            get {
                return _permissions;
            }
            set {
                _permissions = value;
            }
        }

        /// <summary>
        /// The four label properties compute their text from the current ConnectionType on every
        /// read. The view sees new text only through the notifications that the ConnectionType
        /// setter raises.
        /// </summary>
        public string ApiKeyLabel
        {
            get
            {
                return GetLabel("ApiKey");
            }
        }

        public string ApiSecretLabel
        {
            get
            {
                return GetLabel("ApiSecret");
            }
        }

        public string TokenLabel
        {
            get
            {
                return GetLabel("Token");
            }
        }

        public string TokenSecretLabel
        {
            get
            {
                return GetLabel("TokenSecret");
            }
        }

        /// <summary>
        /// Maps a field name and the current connection type to caption text. Twitter and
        /// TwitterSearch have their own captions, and any other type falls to the default branch,
        /// so for example ApiKey gives "App ID" and ApiSecret gives "App Secret". An unrecognised
        /// field name gives an empty string.
        /// </summary>
        private string GetLabel(string labelName)
        {
            switch (labelName)
            {
                case "ApiKey":
                    switch (_connectionType)
                    {
                        case ConnectionType.Twitter:
                            return "Consumer Key (API Key)";
                        case ConnectionType.TwitterSearch:
                            return "Consumer Key / Api Key";
                        default:
                            return "App ID";
                    }
                case "ApiSecret":
                    switch (_connectionType)
                    {
                        case ConnectionType.Twitter:
                            return "Consumer Secret (API Secret)";
                        case ConnectionType.TwitterSearch:
                            return "Consumer Secret / Secret Key";
                        default:
                            return "App Secret";
                    }
                case "Token":
                    switch (_connectionType)
                    {
                        case ConnectionType.Twitter:
                            return "Access Token";
                        case ConnectionType.TwitterSearch:
                            return "User Token";
                        default:
                            return "Access Token";
                    }
                case "TokenSecret":
                    switch (_connectionType)
                    {
                        case ConnectionType.Twitter:
                            return "Access Token Secret";
                        case ConnectionType.TwitterSearch:
                            return "User Secret";
                        default:
                            return "Access Token";
                    }
                default:
                    return string.Empty;
            }
        }

        public ConnectionType ConnectionType
        {
            get
            {
                return _connectionType;
            }
            // Switching type resets AuthenticationUrl to the new connection's default URI and
            // replaces whatever the user had typed; if the factory returns null, the URL is left
            // as it was. Change events then fire for the type, both Facebook flags and all four
            // labels, so the view re-reads them.
            set
            {
                _connectionType = value;

                var connection = SocialOAuthConnectionFactory.GetConnection(ConnectionType);
                if (!ReferenceEquals(connection, null))
                {
                    AuthenticationUrl = connection.AuthenticationUri;
                }

                RaisePropertyChanged(() => ConnectionType);
                RaisePropertyChanged(() => IsFacebookNotSelected);
                RaisePropertyChanged(() => IsFacebookSelected);

                RaisePropertyChanged(() => ApiSecretLabel);
                RaisePropertyChanged(() => ApiKeyLabel);
                RaisePropertyChanged(() => TokenLabel);
                RaisePropertyChanged(() => TokenSecretLabel);
            }
        }

        /// <summary>
        /// The list is built once on first read and cached. Each enum member becomes a ListItem
        /// whose Value is the boxed member and whose Text is its Description attribute text, or the
        /// member name when it has no Description.
        /// </summary>
        public List<ListItem> ConnectionTypes
        {
            get
            {
                if (_connectionTypes != null) { return _connectionTypes; }

                var type = typeof(ConnectionType);
                var items = new List<ListItem>();
                var values = Enum.GetValues(type);
                foreach (var value in values)
                {
                    // GetField looks the member up by name, and ToString on an enum value gives
                    // that name, so this finds the field that carries any Description attribute.
                    var fi = value.GetType().GetField(value.ToString());
                    var attributes = (DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
                    var descriptionText = attributes.Length > 0 ? attributes[0].Description : Enum.GetName(type, value);
                    items.Add(new ListItem() { Value = value, Text = descriptionText });
                }
                _connectionTypes = items;

                return _connectionTypes;
            }
        }

        #endregion Properties

        /// <summary>
        /// The flag is set before the worker starts, so the command stays unavailable until
        /// RunWorkerCompleted clears it.
        /// </summary>
        private void TestConnection()
        {
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public System.Windows.Input.ICommand TestConnectionCommand { get; private set; }

        private bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        /// <summary>
        /// Both ApiKey and ApiSecret must be filled in; otherwise a prompt is shown and nothing is
        /// sent. The request carries ApiKey as the app ID together with Permissions, and the
        /// resulting code is expected back as a FacebookCodeReceivedMessage.
        /// </summary>
        public void GetFacebookToken()
        {
            if (string.IsNullOrEmpty(ApiKey) || string.IsNullOrEmpty(ApiSecret))
            {
                _dialogService.ShowMessage("You must enter an App Key and App Secret before getting the Facebook Token",
                                       "Please Enter An Api Key");
                return;
            }

            // The message constructor rejects a null Permissions with ArgumentNullException, while
            // ApiKey is already known to be non-empty at this point.
            Messenger.Default.Send(new OpenFacebookDialogMessage(ApiKey, Permissions));
            
        }

        public System.Windows.Input.ICommand GetFacebookTokenCommand { get; private set; }

        public System.Windows.Input.ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Collects one newline-terminated line for each empty required field, in the order
        /// checked, and returns an empty string when all are set. For example, a blank Api Key and
        /// a blank Token produce two lines. TokenSecret, Permissions and the proxy fields are not
        /// checked.
        /// </summary>
        private string Validate()
        {
            var errorMessage = string.Empty;

            if (string.IsNullOrEmpty(AuthenticationUrl))
            {
                errorMessage += "Please enter a value for the Authentication Url in the advanced tab.\n";
            }
            if (string.IsNullOrEmpty(ApiKey))
            {
                errorMessage += "Please enter a value for the Api Key.\n";
            }
            if (string.IsNullOrEmpty(ApiSecret))
            {
                errorMessage += "Please enter a value for the Api Secret.\n";
            }
            if (string.IsNullOrEmpty(Token))
            {
                errorMessage += "Please enter a value for the Token.\n";
            }

            return errorMessage;

        }

        /// <summary>
        /// Writes nothing unless Validate returns an empty string. If any write throws, the error
        /// is shown and the dialog stays open, while values written before the failure remain set
        /// on the connection manager.
        /// </summary>
        private void Save()
        {
            try
            {
                var errorMessage = Validate();
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    _dialogService.ShowMessage(errorMessage, "Validation failed.");
                    return;
                }

                // Each value is stored by name through the connection manager's Properties
                // collection, so these strings must match the inner object's property names.
                _connectionManager.Properties["AuthenticationUrl"].SetValue(_connectionManager, AuthenticationUrl);
                _connectionManager.Properties["ApiKey"].SetValue(_connectionManager, ApiKey);
                _connectionManager.Properties["ApiSecret"].SetValue(_connectionManager, ApiSecret);
                _connectionManager.Properties["Token"].SetValue(_connectionManager, Token);
                _connectionManager.Properties["TokenSecret"].SetValue(_connectionManager, TokenSecret);
                _connectionManager.Properties["ConnectionType"].SetValue(_connectionManager, ConnectionType);

                _connectionManager.Properties["Permissions"].SetValue(_connectionManager, Permissions);

                _connectionManager.Properties["ProxyHost"].SetValue(_connectionManager, ProxyHost);
                _connectionManager.Properties["ProxyPort"].SetValue(_connectionManager, ProxyPort);
                _connectionManager.Properties["ProxyPassword"].SetValue(_connectionManager, ProxyPassword); //HTTP Proxy Password for connection
                _connectionManager.Properties["ProxyUserName"].SetValue(_connectionManager, ProxyUserName); //HTTP Proxy User name for connection

                // Unregistering first stops later Facebook code messages from reaching this view
                // model after the dialog closes; RequestClose then lets the view shut it.
                Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);
                RequestClose(this, null);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        #region events

        /// <summary>
        /// Occurs when requesting to close the dialog.
        /// </summary>
        public event EventHandler RequestClose = (d, e) => { };

        #endregion

        /// <summary>
        /// Gets the command to close the connection manager.
        /// </summary>
        public System.Windows.Input.ICommand CloseCommand
        {
            // The command is created lazily on first read and reused afterwards. CanClose always
            // returns true, so the command is always enabled.
            get
            {
                return _closeCommand
                       ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        /// <summary>
        /// Will close the dialog.
        /// </summary>
        public void Close()
        {
            // Closes without writing anything to the connection manager, so edits made in the
            // dialog are discarded. As in Save, the Facebook handler is unregistered before
            // RequestClose is raised.
            if (RequestClose == null) { return; }

            Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            RequestClose(this, null);
        }

        /// <summary>
        /// Checks to see if you the view can be closed.
        /// </summary>
        public bool CanClose()
        {
            //Always allow close of dialog
            return true;
        }
    }
}
