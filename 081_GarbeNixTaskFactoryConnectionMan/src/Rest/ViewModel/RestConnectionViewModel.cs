/*
 * Backs the dialog that edits a REST connection manager. The constructor copies the manager's
 * stored settings into fields, the bound properties let the view edit them, and SaveCommand writes
 * each one back through the wrapper before raising RequestClose. TestConnectionCommand runs a
 * RestConnection authentication on a BackgroundWorker using the current, possibly unsaved, values
 * and shows the outcome in TestResults. The _isRunningTestConnection flag is shared by three
 * places: the command's can-execute check, the start of a test and the worker's completion
 * handler. Proxy and header settings live in two child view models that both the test and the save
 * read from.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModel;
using ConnectionManager = Microsoft.SqlServer.Dts.Runtime.ConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModel
{
    public class RestConnectionViewModel : BaseViewModel
    {
        /// <summary>
        /// Wraps the connection manager being edited; LoadProperties reads from its InnerObject and
        /// Save writes back through SetProperty by property name.
        /// </summary>
        private readonly IConnectionManagerWrapper _connectionManager;

        private readonly ITfDialogService _dialogService;
        /// <summary>
        /// Created with the instance and wired to its handlers once by
        /// InitializeTestConnectionWorker; every test run reuses this same worker.
        /// </summary>
        private BackgroundWorker _testConnectionWorker = new BackgroundWorker();
        /// <summary>
        /// Set true by TestConnection and reset in RunWorkerCompleted; while it is true the test
        /// command's can-execute check returns false.
        /// </summary>
        private bool _isRunningTestConnection;
        private string _userName = string.Empty;
        private string _password = string.Empty;
        private string _restAuthenticationUrl = string.Empty;
        /// <summary>
        /// Placeholder text shown until the first test produces a result.
        /// </summary>
        private string _testResults = "Test Results...";
        private RelayCommand _closeCommand;
        private bool _skipAuthentication;
        private string _successfulAuthenticationToken = string.Empty;
        private Enums.ApiReturnFormat _apiReturnResultsFormat;
        private List<ListItem> _apiReturnResultsFormats;
        private bool _useBase64AuthenticationHeader;
        private OAuthHeaderEditorViewModel _headerEditorViewModel;
        private ProxyEditorViewModel _proxyEditorViewModel;
        /// <summary>
        /// Rejects null arguments, then builds the commands, loads the stored values and wires the
        /// worker; LoadProperties must run before any test or save, because both read the proxy and
        /// header editors it creates.
        /// </summary>
        public RestConnectionViewModel(IConnectionManagerWrapper connectionManager, ITfDialogService dialogService)
        {
            if (connectionManager == null)
            {
                throw new ArgumentNullException(nameof(connectionManager));
            }
            if (dialogService == null)
            {
                throw new ArgumentNullException(nameof(dialogService));
            }
            _connectionManager = connectionManager;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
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
        /// Runs after the worker finishes. It clears the running flag so a test can start again,
        /// shows any exception carried in e.Error, and copies a non-null result into TestResults.
        /// When DoWork caught its own failure, e.Result was never set, so TestResults keeps its
        /// previous text.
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
        /// Runs on the worker's thread. It builds a RestConnection from the current property values
        /// rather than the saved ones, so edits can be tried before saving, and stores
        /// Authenticate's return value as the worker result.
        /// </summary>
        private void testConnectionWorker_DoWork(object sender, DoWorkEventArgs e)
        {

            try
            {
                WebProxy webProxy = null;
                //If the host IsNullOrEmpty, just pass null because we will get an absolute URl exception passing the empty host along
                if (!String.IsNullOrEmpty(_proxyEditorViewModel.ProxyHost))
                {
                    webProxy = new WebProxy(_proxyEditorViewModel.ProxyHost, _proxyEditorViewModel.ProxyPort);
                    // Credentials come from the proxy editor's user name and password; the
                    // editor's ProxyAuthorizationScheme is not applied to the test proxy.
                    webProxy.Credentials = new NetworkCredential(_proxyEditorViewModel.ProxyUserName, _proxyEditorViewModel.ProxyPassword);
                }

                var restConnection = new RestConnection.RestConnection
                {
                    Proxy = webProxy,
                    UseBase64AuthenticationHeader = UseBase64AuthenticationHeader,
                    RestAuthenticationUrl = RestAuthenticationUrl,
                    SuccessfulAuthenticationToken = SuccessfulAuthenticationToken,
                    ApiReturnFormat = ApiReturnResultsFormat, //returns a Json Block or xml block
                    Headers = HeadersViewModel.Headers
                };

                var result = restConnection.Authenticate(UserName, Password);
                e.Result = result;
            }
            catch (Exception ex)
            {
                // Failures are reported here, not through e.Error, so the completion handler sees
                // a null result and leaves TestResults unchanged.
                _dialogService.ShowMessage(String.Format(CultureInfo.InvariantCulture, "Authentication failed. Error was '{0}'", ex.Message),
                    "Authentication failed");
            }
        }





        /// <summary>
        /// Copies the stored settings from the inner RestConnectionManager into backing fields,
        /// bypassing the setters so no change notifications fire during construction. If the inner
        /// object is some other type it returns at once, leaving the defaults and creating no proxy
        /// or header editor.
        /// </summary>
        private void LoadProperties(IConnectionManagerWrapper connectionManager)
        {
            var restConnection = connectionManager.InnerObject as RestConnectionManager.RestConnectionManager;
            if(restConnection == null) return;
            _password = restConnection.GetPassword();
            _userName = restConnection.UserName;
            _restAuthenticationUrl = restConnection.RestAuthenticationUrl;
            _skipAuthentication = restConnection.SkipAuthentication;
            _successfulAuthenticationToken = restConnection.SuccessfulAuthenticationToken;
            _apiReturnResultsFormat = restConnection.ApiReturnFormat;
            _useBase64AuthenticationHeader = restConnection.UseBase64AuthenticationHeader;
            // Each stored header is copied into a new RestConnection.Header, so editing in the
            // dialog leaves the manager's own header objects alone until Save writes the list
            // back; a null header collection passes null to the editor.
            this._headerEditorViewModel = new OAuthHeaderEditorViewModel(restConnection.Headers?.Select(x => new RestConnection.Header {Name = x.Name, Value = x.Value}).ToList(), _dialogService);
            // The proxy password is read through GetProxyPassword, just as the main password is
            // read through GetPassword.
            _proxyEditorViewModel = new ProxyEditorViewModel(restConnection.ProxyHost, restConnection.ProxyUserName, restConnection.GetProxyPassword(), restConnection.ProxyPort,
                restConnection.ProxyAuthorizationScheme);
        }

        public ProxyEditorViewModel ProxyEditorViewModel
        {
            get { return _proxyEditorViewModel; }
            set { _proxyEditorViewModel = value; }
        }

        public OAuthHeaderEditorViewModel HeadersViewModel
        {
            get { return _headerEditorViewModel; }
            set { _headerEditorViewModel = value; }
        }

        public Enums.ApiReturnFormat ApiReturnResultsFormat
        {
            get { return _apiReturnResultsFormat; }
            set
            {
                _apiReturnResultsFormat = value;
                RaisePropertyChanged(()=>ApiReturnResultsFormat);
            }
        }

        public List<ListItem> ApiReturnResultsFormats
        {
            get
            {
                // Built once from the enum's values on first read and cached for later bindings.
                return _apiReturnResultsFormats ?? (_apiReturnResultsFormats = GetListOfItemsFromEnum(typeof(Enums.ApiReturnFormat)));
            }
        }

        public string SuccessfulAuthenticationToken
        {
            get { return _successfulAuthenticationToken; }
            set
            {
                _successfulAuthenticationToken = value;
                RaisePropertyChanged(()=>SuccessfulAuthenticationToken);
            }
        }


        public bool UseBase64AuthenticationHeader
        {
            get { return _useBase64AuthenticationHeader; }
            set
            {
                _useBase64AuthenticationHeader = value;
                RaisePropertyChanged(()=>UseBase64AuthenticationHeader);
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


        public string RestAuthenticationUrl
        {
            get { return _restAuthenticationUrl; }
            set
            {
                _restAuthenticationUrl = value;
                RaisePropertyChanged(()=>RestAuthenticationUrl);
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

        /// <summary>
        /// Loaded and saved like the other settings but not passed to the test connection; its
        /// setter raises no change notification.
        /// </summary>
        public bool SkipAuthentication
        {
            get { return _skipAuthentication; }
            set
            {
                _skipAuthentication = value;
            }
        }

        #region Save Command

        /// <summary>
        /// Marks the test as running before starting the worker, so a second click is blocked by
        /// the can-execute check until RunWorkerCompleted clears the flag.
        /// </summary>
        private void TestConnection()
        {
            _isRunningTestConnection = true;
            _testConnectionWorker.RunWorkerAsync();
        }

        public ICommand TestConnectionCommand { get; private set; }

        /// <summary>
        /// Serves as the can-execute predicate of TestConnectionCommand and returns true only when
        /// no test is running.
        /// </summary>
        private bool IsRunningTestConnection()
        {
            return _isRunningTestConnection == false;
        }

        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Writes every setting back by name, taking proxy values from the proxy editor and headers
        /// as a new list from the header editor, then raises RequestClose. No input is validated
        /// first. If any SetProperty throws, the remaining writes are skipped, the message is shown
        /// and the dialog stays open, while properties already written keep their new values.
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
        #endregion

        #region Close
        public ICommand CloseCommand
        {
            // Created on first read and reused afterwards.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        #region "Close() Methods"

        /// <summary>
        /// Raises RequestClose only when something has subscribed to it.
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

        /// <summary>
        /// The view subscribes to this to close its window; both Save and Close raise it.
        /// </summary>
        public event Action RequestClose;
        #endregion
    }
}
