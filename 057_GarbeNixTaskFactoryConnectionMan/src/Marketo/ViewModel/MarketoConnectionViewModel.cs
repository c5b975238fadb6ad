/*
 * Backs the Marketo connection dialog. The constructor copies stored settings from the wrapped
 * connection manager into the backing fields. Bound properties edit those fields, and
 * TestConnectionCommand runs an authentication attempt on a BackgroundWorker that reads the same
 * properties. Save validates the fields, writes them back by property name through SetProperty,
 * and then raises RequestClose so that the form can close with a true result.
 */
using System;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.Marketo;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System.ComponentModel;
using System.Net;


namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.ViewModel
{
    public class MarketoConnectionViewModel : ViewModelBase
    {
        #region Members

        /// <summary>
        /// Raised after a successful Save and by Close; the form subscribes its own Close to it.
        /// </summary>
        public event Action RequestClose;
        private readonly IConnectionManagerWrapper _connectionManager;
        private readonly ITfDialogService _dialogService;
        private string _userName = string.Empty;
        private string _password = string.Empty;
        private string _restApiUrl = string.Empty;
        private string _proxyUserName = string.Empty;
        private string _proxyPassword = string.Empty;
        private string _proxyHost = string.Empty;
        private bool _useProxy;
        private int _proxyPort;
        private RelayCommand _closeCommand;
        /// <summary>
        /// A single worker is reused for every test, and its handlers are attached once in the
        /// constructor.
        /// </summary>
        private BackgroundWorker _testConnectionWorker = new BackgroundWorker();
        private string _testResults = string.Empty;
        /// <summary>
        /// True from TestConnection until RunWorkerCompleted, and read by the test command's
        /// can-execute predicate.
        /// </summary>
        private bool _isRunningTestConnection;

        #endregion

        #region Constructor

        /// <summary>
        /// LoadProperties writes the backing fields directly, so no PropertyChanged events are
        /// raised during construction.
        /// </summary>
        public MarketoConnectionViewModel(IConnectionManagerWrapper connectionManager, ITfDialogService dialogService)
        {
            if (connectionManager == null) throw new ArgumentNullException("connectionManager");
            if (dialogService == null) throw new ArgumentNullException("dialogService");

            _connectionManager = connectionManager;
            _dialogService = dialogService;


            SaveCommand = new RelayCommand(Save);
            // The second argument is the can-execute predicate, which is false while a test is
            // running.
            TestConnectionCommand = new RelayCommand(TestConnection, IsRunningTestConnection);

            LoadProperties(connectionManager);
            InitializeTestConnectionWorker();
        }

        private void InitializeTestConnectionWorker()
        {
            _testConnectionWorker.DoWork += testConnectionWorker_DoWork;
            _testConnectionWorker.RunWorkerCompleted += testConnectionWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// BackgroundWorker raises this event on the context that called RunWorkerAsync, which for
        /// a WPF window is the UI thread. DoWork catches its own exceptions, so a failed
        /// authentication leaves e.Result null and TestResults keeps its previous text.
        /// </summary>
        private void testConnectionWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _isRunningTestConnection = false;
            if (e.Error != null)
            {
                _dialogService.ShowMessage(e.Error.Message, "Error");
            }
            if (e.Result != null)
            {
                TestResults = e.Result.ToString();
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread and reads the bound properties directly. A proxy is built
        /// only when ProxyHost is non-empty. For example, host "proxy" with port 8080 gives a
        /// WebProxy with those values and the proxy user's credentials.
        /// </summary>
        private void testConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                WebProxy proxy = null;
                if (!string.IsNullOrEmpty(ProxyHost))
                {
                    proxy = new WebProxy(ProxyHost, ProxyPort)
                    {
                        Credentials = new NetworkCredential(ProxyUserName, ProxyPassword)
                    };
                }

                var connection = new MarketoConnection { RestAuthenticationUrl = RestApiUrl, Proxy = proxy };
                // This return value becomes the TestResults text through ToString in the
                // completion handler.
                e.Result = connection.Authenticate(UserName, Password);
            }
            catch (Exception ex)
            {
                // Failures are reported here instead of through e.Error.
                _dialogService.ShowMessage(string.Format("Authentication failed. Error was '{0}'", ex.Message), "Authentication failed");
            }
        }

        /// <summary>
        /// When the inner object is not a MarketoConnectionManager, the method returns and leaves
        /// every field at its default: empty strings and a port of 0. Passwords are read through
        /// getter methods rather than properties.
        /// </summary>
        private void LoadProperties(IConnectionManagerWrapper connectionManager)
        {
            var marketoCm = connectionManager.InnerObject as MarketoConnectionManager;
            if (marketoCm == null) return;

            _password = marketoCm.GetPassword();
            _userName = marketoCm.UserName;
            _restApiUrl = marketoCm.RestApiUrl;
            _proxyUserName = marketoCm.ProxyUserName;
            _proxyPassword = marketoCm.GetProxyPassword();
            _proxyHost = marketoCm.ProxyHost;
            _proxyPort = marketoCm.ProxyPort;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Each setter raises PropertyChanged even when the value is unchanged.
        /// </summary>
        public string ProxyHost
        {
            get { return _proxyHost; }
            set
            {
                _proxyHost = value;
                RaisePropertyChanged(() => ProxyHost);
            }
        }

        public int ProxyPort
        {
            get { return _proxyPort; }
            set
            {
                _proxyPort = value;
                RaisePropertyChanged(() => ProxyPort);
            }
        }

        public bool UseProxy
        {
            get { return _useProxy; }
            set
            {
                _useProxy = value;
                RaisePropertyChanged(() => UseProxy);
            }
        }

        public string ProxyPassword
        {
            get { return _proxyPassword; }
            set
            {
                _proxyPassword = value;
                RaisePropertyChanged(() => ProxyPassword);
            }
        }

        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set
            {
                _proxyUserName = value;
                RaisePropertyChanged(() => ProxyUserName);
            }
        }

        public string RestApiUrl
        {
            get { return _restApiUrl; }
            set
            {
                _restApiUrl = value;
                RaisePropertyChanged(() => RestApiUrl);
            }
        }

        public string UserName
        {
            get { return _userName; }
            set
            {
                _userName = value;
                RaisePropertyChanged(() => UserName);
            }
        }

        public string Password
        {
            get { return _password; }
            set
            {
                _password = value;
                RaisePropertyChanged(() => Password);
            }
        }


        public string TestResults
        {
            get { return _testResults; }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        #endregion

        #region commands

        /// <summary>
        /// The flag is set before the worker starts. RunWorkerAsync throws
        /// InvalidOperationException if the worker is already busy, and the can-execute predicate
        /// helps prevent that.
        /// </summary>
        private void TestConnection()
        {
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public ICommand TestConnectionCommand { get; private set; }

        /// <summary>
        /// Returns true when no test is running.
        /// </summary>
        private bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        public ICommand SaveCommand { get; private set; }

        #endregion

        #region Methods

        /// <summary>
        /// Builds one message with a line for each missing required field, and an empty result
        /// means the input is valid. For example, an empty URL and an empty password produce two
        /// lines. Proxy fields are not checked.
        /// </summary>
        private string Validate()
        {
            string retStr = string.Empty;

            if (string.IsNullOrEmpty(RestApiUrl))
            {
                retStr += "Please enter a value for the Rest Api Url in the advanced tab.\n";
            }
            if (string.IsNullOrEmpty(UserName))
            {
                retStr += "Please enter a value for the User Name.\n";
            }
            if (string.IsNullOrEmpty(Password))
            {
                retStr += "Please enter a value for the Password.\n";
            }
            return retStr;
        }

        /// <summary>
        /// When validation fails, the message is shown, nothing is written and the dialog stays
        /// open.
        /// </summary>
        private void Save()
        {
            try
            {

                var validationMsg = Validate();
                if (!string.IsNullOrEmpty(validationMsg))
                {
                    _dialogService.ShowMessage(validationMsg, "Validation failed.");
                    return;
                }

                // The names passed here must match the connection manager's property names. If one
                // call throws, the writes before it have already been applied.
                _connectionManager.SetProperty("RestApiUrl", RestApiUrl);
                _connectionManager.SetProperty("UserName", UserName);
                _connectionManager.SetProperty("Password", Password);
                _connectionManager.SetProperty("ProxyHost", ProxyHost);
                _connectionManager.SetProperty("ProxyPort", ProxyPort);
                _connectionManager.SetProperty("ProxyPassword", ProxyPassword);
                _connectionManager.SetProperty("ProxyUserName", ProxyUserName);

                RequestClose();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        #endregion

        #region Closing

        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and then reused.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        /// <summary>
        /// Raises RequestClose, which the form handles exactly as it handles a successful Save; the
        /// form's Cancel button closes through IsCancel instead.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
                RequestClose();
        }

        public virtual bool CanClose()
        {
            return true;
        }

        #endregion

    }
}
