/*
 * Backs an editor view for a REST connection manager. The constructor copies the stored settings
 * into fields, the view edits them through bound properties, and Save writes them back by property
 * name before raising RequestClose. A test connection runs on a BackgroundWorker, which builds a
 * RestConnection from the current values plus the proxy and header editor view models, then
 * authenticates with the user name and password. TestConnection sets a running flag and the
 * completed handler clears it. While the flag is set, the test command's can-execute check returns
 * false, so only one test runs at a time.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModel
{
    public class RestConnectionViewModel : BaseViewModel
    {
        /// <summary>
        /// LoadProperties reads this through InnerObject, and Save writes to it through
        /// SetProperty.
        /// </summary>
        private readonly IConnectionManagerWrapper _connectionManager;
        private readonly ITfDialogService _dialogService;
        private string _userName = string.Empty;
        private string _password = string.Empty;
        private string _restAuthenticationUrl = string.Empty;
        /// <summary>
        /// One worker is reused for every test, and its handlers are attached once in the
        /// constructor. BackgroundWorker throws if it is started again while busy, which the
        /// can-execute check on the test command guards against.
        /// </summary>
        private BackgroundWorker _testConnectionWorker = new BackgroundWorker();
        /// <summary>
        /// Placeholder text shown until a test returns a result.
        /// </summary>
        private string _testResults = "Test Results...";
        private string _successfulAuthenticationToken = string.Empty;
        private RelayCommand _closeCommand;
        /// <summary>
        /// True from TestConnection until RunWorkerCompleted, and read through
        /// IsRunningTestConnection.
        /// </summary>
        private bool _isRunningTestConnection;
        private bool _skipAuthentication;
        private Enums.ApiReturnFormat _apiReturnResultsFormat;
        private List<ListItem> _apiReturnResultsFormats;
        private bool _useBase64AuthenticationHeader;
        /// <summary>
        /// Both editor view models are created only by LoadProperties. Save and the test worker
        /// read their values, so they expect them to be set.
        /// </summary>
        private OAuthHeaderEditorViewModel _headerEditorViewModel;
        private ProxyEditorViewModel _proxyEditorViewModel;

        /// <summary>
        /// Both arguments are required. The commands are created first and the properties are
        /// loaded before the worker is wired, so the view can bind to everything as soon as the
        /// constructor returns.
        /// </summary>
        public RestConnectionViewModel(IConnectionManagerWrapper connectionManager, ITfDialogService dialogService)
        {
            if (connectionManager == null)
                throw new ArgumentNullException("connectionManager");

            if (dialogService == null)
                throw new ArgumentNullException("dialogService");

            _connectionManager = connectionManager;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            // The second argument is the can-execute check, which is true only while no test is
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
        /// Runs after DoWork. It clears the running flag first, so a new test is allowed even after
        /// a failure. TestResults changes only when DoWork set a result.
        /// </summary>
        private void testConnectionWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _isRunningTestConnection = false;

            if (e.Error != null)
                _dialogService.ShowMessage(e.Error.Message, "Error");

            if (e.Result != null)
                TestResults = e.Result.ToString();
        }

        /// <summary>
        /// Runs on the worker's thread. Exceptions are caught and shown here, so for them e.Error
        /// stays null and e.Result stays unset, which leaves TestResults unchanged.
        /// </summary>
        private void testConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // The proxy stays null when no host is given. With a host, it uses the port, and
                // the proxy user name and password as credentials.
                WebProxy proxy = null;
                if (!string.IsNullOrEmpty(_proxyEditorViewModel.ProxyHost))
                {
                    proxy = new WebProxy(_proxyEditorViewModel.ProxyHost, _proxyEditorViewModel.ProxyPort)
                    {
                        Credentials = new NetworkCredential(_proxyEditorViewModel.ProxyUserName, _proxyEditorViewModel.ProxyPassword)
                    };
                }

                // Uses the editor's current, possibly unsaved values. SkipAuthentication and the
                // proxy authorization scheme are not passed here.
                var restConnection = new RestConnection.RestConnection
                {
                    Proxy = proxy,
                    UseBase64AuthenticationHeader = UseBase64AuthenticationHeader,
                    RestAuthenticationUrl = RestAuthenticationUrl,
                    SuccessfulAuthenticationToken = SuccessfulAuthenticationToken,
                    ApiReturnFormat = ApiReturnResultsFormat,
                    Headers = HeadersViewModel.Headers
                };

                // Whatever Authenticate returns becomes the result, which RunWorkerCompleted turns
                // into TestResults with ToString.
                e.Result = restConnection.Authenticate(UserName, Password);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(
                    string.Format(CultureInfo.InvariantCulture, "Authentication failed. Error was '{0}'", ex.Message),
                    "Authentication failed");
            }
        }

        /// <summary>
        /// Raised by Save after every write succeeds, and by Close. The view subscribes to it to
        /// close itself.
        /// </summary>
        public event Action RequestClose;

        /// <summary>
        /// Fields are set directly, so no change notifications fire during load. If the inner
        /// object is not a RestConnectionManager, the method returns at once and leaves every field
        /// at its default. Stored headers are copied into new RestConnection.Header objects, and a
        /// null header list is passed on as null.
        /// </summary>
        private void LoadProperties(IConnectionManagerWrapper connectionManager)
        {
            var conn = connectionManager.InnerObject as RestConnectionManager.RestConnectionManager;
            if (conn == null) return;

            _password = conn.GetPassword();
            _userName = conn.UserName;
            _restAuthenticationUrl = conn.RestAuthenticationUrl;
            _skipAuthentication = conn.SkipAuthentication;
            _successfulAuthenticationToken = conn.SuccessfulAuthenticationToken;
            _apiReturnResultsFormat = conn.ApiReturnFormat;
            _useBase64AuthenticationHeader = conn.UseBase64AuthenticationHeader;
            _headerEditorViewModel = new OAuthHeaderEditorViewModel(conn.Headers?.Select(x => new RestConnection.Header { Name = x.Name, Value = x.Value }).ToList(), _dialogService);
            _proxyEditorViewModel = new ProxyEditorViewModel(conn.ProxyHost, conn.ProxyUserName, conn.GetProxyPassword(), conn.ProxyPort, conn.ProxyAuthorizationScheme);
        }

        public ProxyEditorViewModel ProxyEditorViewModel
        {
            get
            {
                return _proxyEditorViewModel;
            }
            set
            {
                _proxyEditorViewModel = value;
            }
        }

        public OAuthHeaderEditorViewModel HeadersViewModel
        {
            get
            {
                return _headerEditorViewModel;
            }
            set
            {
                _headerEditorViewModel = value;
            }
        }

        public Enums.ApiReturnFormat ApiReturnResultsFormat
        {
            get
            {
                return _apiReturnResultsFormat;
            }
            set
            {
                _apiReturnResultsFormat = value;
                RaisePropertyChanged(() => ApiReturnResultsFormat);
            }
        }

        /// <summary>
        /// Built once from the ApiReturnFormat enum on first read, then cached for later reads.
        /// </summary>
        public List<ListItem> ApiReturnResultsFormats
        {
            get
            {
                return _apiReturnResultsFormats ?? (_apiReturnResultsFormats = GetListOfItemsFromEnum(typeof(Enums.ApiReturnFormat)));
            }
        }

        public string SuccessfulAuthenticationToken
        {
            get
            {
                return _successfulAuthenticationToken;
            }
            set
            {
                _successfulAuthenticationToken = value;
                RaisePropertyChanged(() => SuccessfulAuthenticationToken);
            }
        }

        public bool UseBase64AuthenticationHeader
        {
            get
            {
                return _useBase64AuthenticationHeader;
            }
            set
            {
                _useBase64AuthenticationHeader = value;
                RaisePropertyChanged(() => UseBase64AuthenticationHeader);
            }
        }

        public string TestResults
        {
            get
            {
                return _testResults;
            }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        public string RestAuthenticationUrl
        {
            get
            {
                return _restAuthenticationUrl;
            }
            set
            {
                _restAuthenticationUrl = value;
                RaisePropertyChanged(() => RestAuthenticationUrl);
            }
        }

        public string UserName
        {
            get
            {
                return _userName;
            }
            set
            {
                _userName = value;
                RaisePropertyChanged(() => UserName);
            }
        }

        public string Password
        {
            get
            {
                return _password;
            }
            set
            {
                _password = value;
                RaisePropertyChanged(() => Password);
            }
        }

        /// <summary>
        /// Loaded and saved like the others, but its setter raises no change notification and the
        /// test connection does not use it.
        /// </summary>
        public bool SkipAuthentication
        {
            get
            {
                return _skipAuthentication;
            }
            set
            {
                _skipAuthentication = value;
            }
        }

        /// <summary>
        /// Sets the flag before starting the worker, so the command reports that it cannot execute
        /// while the test runs.
        /// </summary>
        private void TestConnection()
        {
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public ICommand TestConnectionCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Returns true only when no test is running, so TestConnectionCommand can execute only
        /// then.
        /// </summary>
        private bool IsRunningTestConnection()
        {
            return !_isRunningTestConnection;
        }

        public ICommand SaveCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Writes each value under its property name, then raises RequestClose. If any SetProperty
        /// call throws, the message is shown and RequestClose is not raised. The calls already made
        /// are not undone here. Headers are passed as a new list made by ToList.
        /// </summary>
        private void Save()
        {
            try
            {
                _connectionManager.SetProperty("RestAuthenticationUrl", RestAuthenticationUrl);
                _connectionManager.SetProperty("UserName", UserName);
                _connectionManager.SetProperty("Password", Password);
                _connectionManager.SetProperty("ProxyHost", _proxyEditorViewModel.ProxyHost);
                _connectionManager.SetProperty("ProxyPort", _proxyEditorViewModel.ProxyPort);
                _connectionManager.SetProperty("ProxyPassword", _proxyEditorViewModel.ProxyPassword);
                _connectionManager.SetProperty("ProxyUserName", _proxyEditorViewModel.ProxyUserName);
                _connectionManager.SetProperty("ProxyAuthorizationScheme", _proxyEditorViewModel.ProxyAuthorizationScheme);
                _connectionManager.SetProperty("SkipAuthentication", SkipAuthentication);
                _connectionManager.SetProperty("SuccessfulAuthenticationToken", SuccessfulAuthenticationToken);
                _connectionManager.SetProperty("ApiReturnFormat", ApiReturnResultsFormat);
                _connectionManager.SetProperty("UseBase64AuthenticationHeader", UseBase64AuthenticationHeader);
                _connectionManager.SetProperty("Headers", _headerEditorViewModel.Headers.ToList());
                RequestClose();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }


        public ICommand CloseCommand
        {
            // Created on first read and reused afterwards.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public virtual void Close()
        {
            // Raised only when at least one handler is subscribed.
            if (RequestClose != null) RequestClose();
        }

        /// <summary>
        /// Always true, so closing is always allowed. It is virtual so a subclass can change the
        /// rule.
        /// </summary>
        public virtual bool CanClose()
        {
            return true;
        }
    }
}
