using GarbeNix.Common.Wrappers;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel
{
    using System.Collections.Generic;
    using GalaSoft.MvvmLight;

    /// <summary>
    /// Holds proxy settings for ProxyEditor. Values arrive only through the constructor, and no
    /// validation is applied to them.
    /// </summary>
    public class ProxyEditorViewModel : BaseViewModel
    {
        #region Constructor(s)

        public ProxyEditorViewModel(string proxyHost, string proxyUserName, string proxyPassword, int proxyPort, AuthorizationScheme proxyAuthorizationScheme)
        {
            // Fields are assigned directly, so construction raises no PropertyChanged.
            this._proxyHost = proxyHost;
            this._proxyUserName = proxyUserName;
            this._proxyPassword = proxyPassword;
            this._proxyPort = proxyPort;
            this._proxyAuthorizationScheme = proxyAuthorizationScheme;
        }
        #endregion
        #region Public Properties

        private List<ListItem> _proxyAuthorizationSchemes;
        /// <summary>
        /// A property to contain a list of available proxy authorization schemes.
        /// </summary>
        public List<ListItem> ProxyAuthorizationSchemes
        {
            // Built on first read and cached, so the ComboBox always gets the same list instance.
            // OAuth2 is passed in as a special-case value.
            get { return _proxyAuthorizationSchemes ?? (_proxyAuthorizationSchemes = GetListOfItemsFromEnum(typeof (AuthorizationScheme), new[] {(int) AuthorizationScheme.OAuth})); }
        }

        private string _proxyHost;
        /// <summary>
        /// A property to contain the hostname of the proxy.
        /// </summary>
        public string ProxyHost
        {
            get { return _proxyHost; }
            set
            {
                // This setter and the ones below return early on equal values, so bindings get no
                // redundant notifications.
                if (_proxyHost == value)
                    return;

                _proxyHost = value;
                this.RaisePropertyChanged("ProxyHost");
            }
        }

        private string _proxyUserName;
        /// <summary>
        /// A property to contain a user name to authenticate to the proxy.
        /// </summary>
        public string ProxyUserName
        {
            get { return _proxyUserName; }
            set
            {
                if (_proxyUserName == value)
                    return;

                _proxyUserName = value;
                this.RaisePropertyChanged("ProxyUserName");
            }
        }

        private string _proxyPassword;
        /// <summary>
        /// A property to contain a password to authenticate to the proxy.
        /// </summary>
        public string ProxyPassword
        {
            get { return _proxyPassword; }
            set
            {
                if (_proxyPassword == value)
                    return;

                _proxyPassword = value;
                this.RaisePropertyChanged("ProxyPassword");
            }
        }

        private int _proxyPort;
        /// <summary>
        /// A property to contain the port of the proxy.
        /// </summary>
        public int ProxyPort
        {
            get { return _proxyPort; }
            set
            {
                // No range check is made, so 0 or negative ports are stored as given. Text that
                // cannot be converted to int never reaches this setter.
                if (_proxyPort == value)
                    return;

                _proxyPort = value;
                this.RaisePropertyChanged("ProxyPort");
            }
        }

        private AuthorizationScheme _proxyAuthorizationScheme;
        /// <summary>
        /// A property to contain the proxy authorization scheme.
        /// </summary>
        public AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return _proxyAuthorizationScheme; }
            set
            {
                // Reselecting the current scheme raises no notification.
                if (_proxyAuthorizationScheme == value)
                    return;

                _proxyAuthorizationScheme = value;
                this.RaisePropertyChanged("ProxyAuthorizationScheme");
            }
        }
        #endregion
    }
}
