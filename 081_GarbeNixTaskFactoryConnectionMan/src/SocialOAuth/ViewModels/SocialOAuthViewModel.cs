/*
 * Backs the editing dialog for an OAuth social-media connection manager. It copies the stored
 * settings into bindable properties, lets the user test them or get a Facebook token, and writes
 * them back. The constructor subscribes to FacebookCodeReceivedMessage on the default MvvmLight
 * messenger, builds the commands, loads the properties, then wires the background test worker.
 * When a Facebook code arrives as a message, it is exchanged for a token through the connection
 * factory. Save validates the values, writes each one back onto the ConnectionManager by name,
 * unsubscribes and raises RequestClose. Close does the last two steps without saving.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using System.Net;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    public class SocialOAuthViewModel : ViewModelBase
    {
        /// <summary>
        /// The event starts with an empty handler, so raising it never meets a null delegate when
        /// nothing has subscribed.
        /// </summary>
        public event EventHandler RequestClose = (d, e) => { };

        /// <summary>
        /// The designer's connection manager. LoadProperties reads it once, and Save writes to it
        /// through its Properties collection.
        /// </summary>
        private readonly ConnectionManager _connectionManager;

        public SocialOAuthViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
        {
            _connectionManager = connectionManager;
            _dialogService = dialogService;

            Messenger.Default.Register<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            SaveCommand = new RelayCommand(Save);
            // The second argument is the can-execute check; it allows a new test only while none
            // is running.
            TestConnectionCommand = new RelayCommand(TestConnection, IsRunningTestConnection);
            GetFacebookTokenCommand = new RelayCommand(GetFacebookToken);

            // LoadProperties writes the backing fields directly. As a result, no change
            // notifications fire during construction, and the ConnectionType setter's reset of
            // AuthenticationUrl is bypassed.
            LoadProperties(connectionManager);

            InitializeTestConnectionWorker();
        }

        /// <summary>
        /// Always asks the factory for a Facebook connection, whatever ConnectionType is selected.
        /// It adds the proxy if one is set, then casts the connection to ICodeToToken to trade the
        /// code, ApiKey and ApiSecret for a token. Setting Token raises a change notification, so
        /// the bound field updates. Any exception, including a failed cast, ends in a message box
        /// instead of propagating.
        /// </summary>
        private void OnFacebookCodeReceived(FacebookCodeReceivedMessage obj)
        {
            try
            {
                var connection = SocialOAuthConnectionFactory.GetConnection(SocialOAuthConnectionFactory.ConnectionTypeEnum.Facebook);

                // A proxy is attached whenever ProxyHost is non-empty. For example, host "proxy"
                // with port 8080 gives WebProxy("proxy", 8080) with the stored user name and
                // password as credentials.
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    var proxy = new WebProxy(ProxyHost, ProxyPort) { Credentials = new NetworkCredential(ProxyUserName, ProxyPassword) };
                    connection.Proxy = proxy;
                }

                Token = ((ICodeToToken)connection).TurnCodeIntoToken(obj.Code, ApiKey, ApiSecret);
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format("Could not create Facebook token. Error was '{0}'",
                                                              exception.Message),
                                                                "Could not retrieve Facebook token.");
            }
        }

        private void InitializeTestConnectionWorker()
        {
            _testConnectionWorker.DoWork += TestConnectionWorker_DoWork;
            _testConnectionWorker.RunWorkerCompleted += TestConnectionWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// Runs after DoWork and clears the running flag so the test command can execute again; if
        /// the work threw, e.Error is shown.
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
        /// Runs on a BackgroundWorker thread. It builds a connection of the selected type, sets its
        /// authentication URI and any proxy, then calls Authenticate with the four credentials.
        /// Success and failure are both reported through the dialog service, because exceptions are
        /// caught here instead of reaching RunWorkerCompleted.
        /// </summary>
        private void TestConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                var connection = SocialOAuthConnectionFactory.GetConnection(ConnectionType);
                connection.AuthenticationUri = AuthenticationUrl;

                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    var proxy = new WebProxy(ProxyHost, ProxyPort) { Credentials = new NetworkCredential(ProxyUserName, ProxyPassword) };
                    connection.Proxy = proxy;
                }

                connection.Authenticate(ApiKey, ApiSecret, Token, TokenSecret);

                _dialogService.ShowMessage("Connection Succeeded!", "Success!");
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format("Authentication failed. Error was '{0}'",
                                                              exception.Message),
                                                                "Authentication failed");
            }
        }

        /// <summary>
        /// Copies the stored values into the backing fields; the secrets come from Get methods, not
        /// properties. If the inner object is not a SocialOAuthConnectionManager, each field keeps
        /// its initializer value: Twitter as the type, empty strings, port 0 and null Permissions.
        /// </summary>
        private void LoadProperties(ConnectionManager connectionManager)
        {
            var props = connectionManager.InnerObject as SocialOAuthConnectionManager;

            if (props == null)
            {
                return;
            }

            _connectionType = props.ConnectionType;
            _apiSecret = props.GetApiSecret();
            _apiKey = props.ApiKey;
            _token = props.Token;
            _tokenSecret = props.GetTokenSecret();
            _authenticationUrl = props.AuthenticationUrl;
            _proxyUserName = props.ProxyUserName;
            _proxyPassword = props.GetProxyPassword();
            _proxyHost = props.ProxyHost;
            _proxyPort = props.ProxyPort;
            _permissions = props.Permissions;
        }

        /// <summary>
        /// Exactly one of this flag and IsFacebookNotSelected is true for any connection type, and
        /// the ConnectionType setter raises notifications for both.
        /// </summary>
        public bool IsFacebookSelected
        {
            get { return _connectionType == SocialOAuthConnectionFactory.ConnectionTypeEnum.Facebook; }
        }

        public bool IsFacebookNotSelected
        {
            get { return _connectionType != SocialOAuthConnectionFactory.ConnectionTypeEnum.Facebook; }
        }

        /// <summary>
        /// One worker is reused for every test. RunWorkerAsync throws if the worker is still busy,
        /// which is why TestConnection sets the flag checked by the command's can-execute test.
        /// </summary>
        private readonly BackgroundWorker _testConnectionWorker = new BackgroundWorker();

        private string _proxyHost = string.Empty;
        /// <summary>
        /// Each bindable property below stores its value in its backing field, then raises
        /// PropertyChanged through the MvvmLight expression overload, which takes the property name
        /// from the lambda.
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
        /// Stays 0 unless loaded or edited, and Save writes that value back as it stands.
        /// </summary>
        private int _proxyPort;

        public int ProxyPort
        {
            get { return _proxyPort; }
            set
            {
                _proxyPort = value;
                RaisePropertyChanged(() => ProxyPort);
            }
        }

        private bool _useProxy;

        public bool UseProxy
        {
            get { return _useProxy; }
            set
            {
                _useProxy = value;
                RaisePropertyChanged(() => UseProxy);
            }
        }

        private string _proxyPassword = string.Empty;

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

        private string _proxyUserName = string.Empty;

        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set
            {
                _proxyUserName = value;
                RaisePropertyChanged(() => ProxyUserName);
            }
        }

        private string _authenticationUrl = string.Empty;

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

        private string _apiKey = string.Empty;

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

        private string _apiSecret = string.Empty;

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

        private string _token = string.Empty;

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

        private string _tokenSecret = string.Empty;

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
        /// Unlike the other settings, Permissions raises no change notification and starts as null,
        /// not empty; OpenFacebookDialogMessage rejects a null value.
        /// </summary>
        private string _permissions;
        public string Permissions
        {
            get { return _permissions; }
            set { _permissions = value; }
        }

        /// <summary>
        /// The four label properties derive from _connectionType through GetLabel, so the
        /// ConnectionType setter re-raises all of them.
        /// </summary>
        public string ApiKeyLabel
        {
            get { return GetLabel("ApiKey"); }
        }

        public string ApiSecretLabel
        {
            get { return GetLabel("ApiSecret"); }
        }

        public string TokenLabel
        {
            get { return GetLabel("Token"); }
        }

        public string TokenSecretLabel
        {
            get { return GetLabel("TokenSecret"); }
        }

        /// <summary>
        /// Maps a field name and the current connection type to a caption. Twitter and LinkedIn
        /// have their own wording, and every other type, Facebook included, falls to the default
        /// branch. For example, with LinkedIn selected, GetLabel("Token") returns "User Token". An
        /// unknown labelName gives an empty string.
        /// </summary>
        private string GetLabel(string labelName)
        {
            switch (labelName)
            {
                case "ApiKey":
                    switch (_connectionType)
                    {
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter:
                            return "Consumer Key (API Key)";
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.LinkedIn:
                            return "Consumer Key / Api Key";
                        default:
                            return "App ID";
                    }
                case "ApiSecret":
                    switch (_connectionType)
                    {
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter:
                            return "Consumer Secret (API Secret)";
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.LinkedIn:
                            return "Consumer Secret / Secret Key";
                        default:
                            return "App Secret";
                    }
                case "Token":
                    switch (_connectionType)
                    {
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter:
                            return "Access Token";
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.LinkedIn:
                            return "User Token";
                        default:
                            return "Access Token";
                    }
                case "TokenSecret":
                    switch (_connectionType)
                    {
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter:
                            return "Access Token Secret";
                        case SocialOAuthConnectionFactory.ConnectionTypeEnum.LinkedIn:
                            return "User Secret";
                        default:
                            return "Access Token";
                    }
            }
            return string.Empty;
        }

        /// <summary>
        /// Defaults to Twitter; LoadProperties overwrites it when a SocialOAuthConnectionManager is
        /// present.
        /// </summary>
        private SocialOAuthConnectionFactory.ConnectionTypeEnum _connectionType = SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter;

        public SocialOAuthConnectionFactory.ConnectionTypeEnum ConnectionType
        {
            get
            {
                return _connectionType;
            }
            // Changing the type sets AuthenticationUrl to the new connection's default URI
            // whenever the factory returns a connection, which replaces any URL typed earlier. It
            // then raises notifications for the flags and all four labels, because they derive
            // from this value.
            set
            {
                _connectionType = value;
                var connection = SocialOAuthConnectionFactory.GetConnection(ConnectionType);

                if (connection != null)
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

        private List<ListItem> _connectionTypes;

        /// <summary>
        /// Built on first read and cached. For each enum value, reflection reads its
        /// DescriptionAttribute: the text is the description if there is one, otherwise the
        /// member's name, and Value holds the boxed enum value.
        /// </summary>
        public List<ListItem> ConnectionTypes
        {
            get
            {
                if (_connectionTypes != null)
                {
                    return _connectionTypes;
                }

                var type = typeof(SocialOAuthConnectionFactory.ConnectionTypeEnum);
                var values = new List<ListItem>();
                foreach (var fi in Enum.GetValues(type))
                {
                    var attributes =
                        (DescriptionAttribute[])
                        fi.GetType().GetField(fi.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
                    var name = attributes.Length > 0 ? attributes[0].Description : Enum.GetName(type, fi);
                    var itemValue = new ListItem() { Value = fi, Text = name };
                    values.Add(itemValue);
                }
                _connectionTypes = values;
                return _connectionTypes;
            }
        }

        /// <summary>
        /// The flag is set before the worker starts, so the command cannot launch a second run
        /// while one is busy.
        /// </summary>
        private void TestConnection()
        {
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public ICommand TestConnectionCommand { get; private set; }

        private bool _isRunningTestConnection;

        private bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        /// <summary>
        /// Requires both ApiKey and ApiSecret before asking for the dialog. The message does not
        /// carry the secret, but OnFacebookCodeReceived needs it later to exchange the returned
        /// code.
        /// </summary>
        public void GetFacebookToken()
        {
            if (string.IsNullOrEmpty(ApiKey) ||
                string.IsNullOrEmpty(ApiSecret))
            {
                _dialogService.ShowMessage("You must enter an App Key and App Secret before getting the Facebook Token", "Please Enter An Api Key");
                return;
            }

            Messenger.Default.Send(new OpenFacebookDialogMessage(ApiKey, Permissions));
        }

        public ICommand GetFacebookTokenCommand { get; private set; }

        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Created lazily by the CloseCommand getter.
        /// </summary>
        private RelayCommand _closeCommand;

        private readonly ITfDialogService _dialogService;

        /// <summary>
        /// Adds one line for each missing required value and returns the result; an empty string
        /// means valid. For example, a blank ApiKey and a blank Token give two lines. TokenSecret
        /// and the proxy settings are optional.
        /// </summary>
        private string Validate()
        {
            var message = string.Empty;

            if (string.IsNullOrEmpty(AuthenticationUrl))
            {
                message += "Please enter a value for the Authentication Url in the advanced tab.\n";
            }

            if (string.IsNullOrEmpty(ApiKey))
            {
                message += "Please enter a value for the Api Key.\n";
            }

            if (string.IsNullOrEmpty(ApiSecret))
            {
                message += "Please enter a value for the Api Secret.\n";
            }

            if (string.IsNullOrEmpty(Token))
            {
                message += "Please enter a value for the Token.\n";
            }

            return message;
        }

        /// <summary>
        /// Returns without writing anything if validation produced any message. Otherwise it writes
        /// each value by property name. Any exception is shown as a message; writes already made
        /// stay in place, and the dialog stays open.
        /// </summary>
        private void Save()
        {
            try
            {
                var validationMessage = Validate();

                if (!string.IsNullOrEmpty(validationMessage))
                {
                    _dialogService.ShowMessage(validationMessage, "Validation failed.");
                    return;
                }

                _connectionManager.Properties["AuthenticationUrl"].SetValue(_connectionManager, AuthenticationUrl);
                _connectionManager.Properties["ApiKey"].SetValue(_connectionManager, ApiKey);
                _connectionManager.Properties["ApiSecret"].SetValue(_connectionManager, ApiSecret);
                _connectionManager.Properties["Token"].SetValue(_connectionManager, Token);
                _connectionManager.Properties["TokenSecret"].SetValue(_connectionManager, TokenSecret);
                _connectionManager.Properties["ConnectionType"].SetValue(_connectionManager, ConnectionType);
                _connectionManager.Properties["Permissions"].SetValue(_connectionManager, Permissions);
                _connectionManager.Properties["ProxyHost"].SetValue(_connectionManager, ProxyHost);
                _connectionManager.Properties["ProxyPort"].SetValue(_connectionManager, ProxyPort);
                _connectionManager.Properties["ProxyPassword"].SetValue(_connectionManager, ProxyPassword);
                _connectionManager.Properties["ProxyUserName"].SetValue(_connectionManager, ProxyUserName);

                // Unregistering before RequestClose keeps later Facebook codes from reaching this
                // view model after it has finished.
                Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

                RequestClose(this, null);
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(exception.Message, "Could not save. Error occurred.");
            }
        }

        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        /// <summary>
        /// Leaves without saving: it drops the messenger registration and raises RequestClose, so
        /// the connection manager is not changed.
        /// </summary>
        public void Close()
        {
            if (RequestClose == null)
            {
                return;
            }

            Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            RequestClose(this, null);
        }

        /// <summary>
        /// Always true, so the close command is never disabled.
        /// </summary>
        public bool CanClose()
        {
            return true;
        }
    }
}
