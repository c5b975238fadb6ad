/*
 * Backs the OAuth 1 connection editor. The constructor copies the stored key, secrets, token,
 * signature type, realm, verifier, headers and proxy settings into fields, and the view edits them
 * through bound properties. Save checks the required fields and then writes each value back by
 * property name. RequestClose, which the form uses to close itself, is raised after a successful
 * save and by Close.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.ViewModels
{
    public class RestOAuthViewModel : BaseViewModel
    {
        /// <summary>
        /// Read through InnerObject during load, and written through SetProperty on save.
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

        /// <summary>
        /// SaveCommand is created before the properties are loaded, so it exists as soon as the
        /// constructor returns.
        /// </summary>
        public RestOAuthViewModel(IConnectionManagerWrapper connectionManager, ITfDialogService dialogService)
        {
            _connectionManager = connectionManager;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            LoadProperties(connectionManager);
        }

        /// <summary>
        /// Starts with an empty handler, so it can be raised without a null check even before the
        /// form subscribes.
        /// </summary>
        public event EventHandler RequestClose = (d, e) => { };

        /// <summary>
        /// If the inner object is not a RestOAuthConnectionManager, the method returns at once,
        /// leaving the fields at their defaults and both editor view models null. Fields are set
        /// directly, so no notifications fire. The stored header collection is passed to the header
        /// editor as it is, not copied.
        /// </summary>
        private void LoadProperties(IConnectionManagerWrapper connectionManager)
        {
            var connMgr = connectionManager.InnerObject as RestOAuthConnectionManager.RestOAuthConnectionManager;
            if (connMgr == null) return;

            _apiSecret = connMgr.GetApiSecret();
            _apiKey = connMgr.ApiKey;
            _token = connMgr.Token;
            _tokenSecret = connMgr.GetTokenSecret();
            _signatureType = connMgr.SignatureType;
            _realm = connMgr.Realm;
            _verifier = connMgr.Verifier;
            _headerEditorViewModel = new OAuthHeaderEditorViewModel(connMgr.Headers, _dialogService);
            _proxyEditorViewModel = new ProxyEditorViewModel(connMgr.ProxyHost, connMgr.ProxyUserName, connMgr.GetProxyPassword(), connMgr.ProxyPort, connMgr.ProxyAuthorizationScheme);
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

        public string Verifier
        {
            get
            {
                return _verifier;
            }
            set
            {
                // Verifier and SignatureType notify only when the value actually changes, while
                // the other setters notify on every assignment.
                if (_verifier == value) return;
                _verifier = value;
                RaisePropertyChanged(() => Verifier);
            }
        }

        public string Realm
        {
            get
            {
                return _realm;
            }
            set
            {
                _realm = value;
                RaisePropertyChanged(() => Realm);
            }
        }

        public OAuth1RestConnection.SignatureTypes SignatureType
        {
            get
            {
                return _signatureType;
            }
            set
            {
                if (_signatureType == value) return;
                _signatureType = value;
                RaisePropertyChanged(() => SignatureType);
            }
        }

        public List<ListItem> SignatureTypes
        {
            get
            {
                // Built once from the SignatureTypes enum on first read, then cached.
                return _signatureTypes ?? (_signatureTypes = GetListOfItemsFromEnum(typeof(OAuth1RestConnection.SignatureTypes)));
            }
        }

        public ICommand SaveCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Adds one line, ending in a newline, for each required field that is null or empty. For
        /// example, an empty ApiKey and Token give two lines. When all three are filled, the result
        /// is an empty string, which Save treats as valid. A value of only spaces counts as filled.
        /// TokenSecret, Realm and Verifier are optional.
        /// </summary>
        private string Validate()
        {
            var validationMessages = string.Empty;
            if (string.IsNullOrEmpty(ApiKey))
                validationMessages += "Please enter a value for the Api Key.\n";
            if (string.IsNullOrEmpty(ApiSecret))
                validationMessages += "Please enter a value for the Api Secret.\n";
            if (string.IsNullOrEmpty(Token))
                validationMessages += "Please enter a value for the Token.\n";
            return validationMessages;
        }

        /// <summary>
        /// Validation runs first, and if it fails nothing is written and the dialog stays open. If
        /// a SetProperty call throws, the message is shown, RequestClose is not raised, and earlier
        /// writes stay in place.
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
                // ToList gives the connection manager a separate list instead of the editor's own
                // collection.
                _connectionManager.SetProperty("Headers", _headerEditorViewModel.Headers.ToList());

                // The event arguments are null here and in Close, so handlers must not read them.
                RequestClose(this, null);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
            }
        }

        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        /// <summary>
        /// Raises RequestClose without validating or saving.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null) RequestClose(this, null);
        }

        public virtual bool CanClose()
        {
            return true;
        }
    }
}
