/*
 * Backs the dialog that edits an OAuth 1 REST connection manager. The constructor copies the
 * manager's stored values into fields, and the properties let the view edit them with change
 * notification. SaveCommand validates the required fields before writing every value back through
 * the wrapper and raising RequestClose. Proxy and header settings are held by two child view
 * models created during loading and read again at save time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.Views;
using ConnectionManager = Microsoft.SqlServer.Dts.Runtime.ConnectionManager;


namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.ViewModels
{
    public class RestOAuthViewModel : BaseViewModel
    {

        /// <summary>
        /// Starts with an empty handler, so Save can raise it without a null check even when no
        /// view has subscribed.
        /// </summary>
        public event EventHandler RequestClose = delegate { };
        /// <summary>
        /// Read once by LoadProperties and written through SetProperty by name in Save.
        /// </summary>
        private readonly IConnectionManagerWrapper _connectionManager;
        private readonly ITfDialogService _dialogService;
        private string _apiKey = string.Empty;
        private string _apiSecret = string.Empty;
        private string _token = string.Empty;
        private string _tokenSecret = string.Empty;
        private OAuth1RestConnection.SignatureTypes _signatureType;
        private string _realm;
        private RelayCommand _closeCommand;
        private OAuthHeaderEditorViewModel _headerEditorViewModel;
        private ProxyEditorViewModel _proxyEditorViewModel;
        private List<ListItem> _signatureTypes;
        private string _verifier;

        public RestOAuthViewModel(IConnectionManagerWrapper connectionManager, ITfDialogService dialogService)
        {
            _connectionManager = connectionManager;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            LoadProperties(connectionManager);
        }

        /// <summary>
        /// Fills the backing fields directly, so no change notifications fire during construction.
        /// When the inner object is not a RestOAuthConnectionManager it returns at once, leaving
        /// the strings at their defaults and the proxy and header editors unset, both of which Save
        /// reads.
        /// </summary>
        private void LoadProperties(IConnectionManagerWrapper connectionManager)
        {
            var restConnection = connectionManager.InnerObject as RestOAuthConnectionManager.RestOAuthConnectionManager;
            if(restConnection == null) return;
            // Secrets are read through getter methods rather than properties, as the proxy
            // password is below.
            _apiSecret = restConnection.GetApiSecret();
            _apiKey = restConnection.ApiKey;
            _token = restConnection.Token;
            _tokenSecret = restConnection.GetTokenSecret();
            _signatureType = restConnection.SignatureType;
            _realm = restConnection.Realm;
            _verifier = restConnection.Verifier;
            // The manager's header collection is handed to the editor as it is, not copied item by
            // item.
            _headerEditorViewModel = new OAuthHeaderEditorViewModel(restConnection.Headers, _dialogService);
            _proxyEditorViewModel = new ProxyEditorViewModel(restConnection.ProxyHost, restConnection.ProxyUserName, restConnection.GetProxyPassword(), restConnection.ProxyPort, restConnection.ProxyAuthorizationScheme);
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

        public string ApiKey
        {
            get { return _apiKey; }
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

        public string Token
        {
            get { return _token; }
            set
            {
                _token = value;
                RaisePropertyChanged(() => Token);
            }
        }

        public string TokenSecret
        {
            get { return _tokenSecret; }
            set
            {
                _tokenSecret = value;
                RaisePropertyChanged(() => TokenSecret);
            }
        }

        public string Verifier
        {
            get { return _verifier; }
            set
            {
                // Raises a notification only on an actual change; SignatureType uses the same
                // early return.
                if (_verifier == value) return;
                _verifier = value;
                RaisePropertyChanged(() => Verifier);
            }
        }

        public string Realm
        {
            get { return _realm; }
            set
            {
                _realm = value;
                RaisePropertyChanged(() => Realm);
            }
        }

        public OAuth1RestConnection.SignatureTypes SignatureType
        {
            get { return _signatureType; }
            set
            {
                if (_signatureType == value) return;
                _signatureType = value;
                RaisePropertyChanged(() => SignatureType);
            }
        }

        public List<ListItem> SignatureTypes
        {
            // Built once from the enum's values on first read and cached.
            get { return _signatureTypes ?? (_signatureTypes = GetListOfItemsFromEnum(typeof (OAuth1RestConnection.SignatureTypes))); }
        }

        public ICommand SaveCommand { get; private set; }


        /// <summary>
        /// Collects one line per missing required value and returns them joined, so an empty string
        /// means the input passed. For example, with ApiKey and Token empty and ApiSecret set, it
        /// returns two lines. TokenSecret, Realm and Verifier are not checked, and a value made
        /// only of spaces counts as present.
        /// </summary>
        private string Validate()
        {
            string returnString = string.Empty;
            if (String.IsNullOrEmpty(ApiKey))
            {
                returnString += "Please enter a value for the Api Key.\n";
            }
            if (String.IsNullOrEmpty(ApiSecret))
            {
                returnString += "Please enter a value for the Api Secret.\n";
            }
            if (String.IsNullOrEmpty(Token))
            {
                returnString += "Please enter a value for the Token.\n";
            }
            return returnString;
        }

        /// <summary>
        /// When validation fails it shows every problem at once and writes nothing. Otherwise it
        /// writes each setting by name, with proxy values from the proxy editor and headers as a
        /// new list, then raises RequestClose so the view closes. A SetProperty exception skips the
        /// remaining writes and keeps the dialog open, while values already written stay written.
        /// </summary>
        private void Save()
        {
            try
            {
                string validationString = Validate();
                if (!String.IsNullOrEmpty(validationString))
                {
                    _dialogService.ShowMessage(validationString, "Validation failed.");
                    return;
                }
                _connectionManager.SetProperty("ApiKey", ApiKey);
                _connectionManager.SetProperty("ApiSecret", ApiSecret);
                _connectionManager.SetProperty("Token", Token);
                _connectionManager.SetProperty("TokenSecret", TokenSecret);
                _connectionManager.SetProperty("ProxyHost", _proxyEditorViewModel.ProxyHost);
                _connectionManager.SetProperty("ProxyPort", _proxyEditorViewModel.ProxyPort);
                _connectionManager.SetProperty("ProxyPassword", _proxyEditorViewModel.ProxyPassword);
                _connectionManager.SetProperty("ProxyUserName", _proxyEditorViewModel.ProxyUserName);
                _connectionManager.SetProperty("ProxyAuthorizationScheme", _proxyEditorViewModel.ProxyAuthorizationScheme);
                _connectionManager.SetProperty("SignatureType", SignatureType);
                _connectionManager.SetProperty("Realm", Realm);
                _connectionManager.SetProperty("Verifier", Verifier);
                _connectionManager.SetProperty("Headers", _headerEditorViewModel.Headers.ToList());
                // Raised with null event args; the form's handler uses neither argument.
                RequestClose(this, null);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        #region Close
        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        #region "Close() Methods"

        /// <summary>
        /// Closes without saving anything; the view's handler closes the window.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
                RequestClose(this, null);
        }

        public virtual bool CanClose()
        {
            return true;
        }
        #endregion

        #endregion
    }
}
