/*
 * Holds proxy settings (host, user name, password, port and authorization scheme) as bindable
 * properties seeded from the constructor arguments. Each setter stores the value and raises a
 * change notification only when the value differs, and the list of scheme choices is built on
 * first read. Nothing in this class writes the values anywhere; callers read them back from the
 * properties.
 */
using System.Collections.Generic;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel
{
    public class ProxyEditorViewModel : BaseViewModel
    {
        private string _proxyHost;
        private string _proxyUserName;
        private string _proxyPassword;
        private int _proxyPort;
        private AuthorizationScheme _proxyAuthorizationScheme;
        private List<ListItem> _proxyAuthorizationSchemes;

        public ProxyEditorViewModel(string proxyHost, string proxyUserName, string proxyPassword, int proxyPort,
            AuthorizationScheme proxyAuthorizationScheme)
        {
            this._proxyHost = proxyHost;
            this._proxyUserName = proxyUserName;
            this._proxyPassword = proxyPassword;
            this._proxyPort = proxyPort;
            this._proxyAuthorizationScheme = proxyAuthorizationScheme;
        }

        public List<ListItem> ProxyAuthorizationSchemes
        {
            get
            {
                // Built from the AuthorizationScheme enum on the first read and cached, so later
                // reads return the same list instance; OAuth20 is passed through as its integer
                // value.
                if (this._proxyAuthorizationSchemes == null)
                {
                    this._proxyAuthorizationSchemes = GetListOfItemsFromEnum(typeof (AuthorizationScheme),
                        (int) AuthorizationScheme.OAuth20);
                }
                return this._proxyAuthorizationSchemes;
            }
        }

        public string ProxyHost
        {
            get { return this._proxyHost; }
            set
            {
                // Equal values return early, so setting the same host again raises no
                // PropertyChanged event.
                if (this._proxyHost == value)
                {
                    return;
                }

                this._proxyHost = value;
                this.RaisePropertyChanged("ProxyHost");
            }
        }

        public string ProxyUserName
        {
            get { return this._proxyUserName; }
            set
            {
                if (this._proxyUserName == value)
                {
                    return;
                }

                this._proxyUserName = value;
                this.RaisePropertyChanged("ProxyUserName");
            }
        }

        public string ProxyPassword
        {
            get { return this._proxyPassword; }
            set
            {
                if (this._proxyPassword == value)
                {
                    return;
                }

                this._proxyPassword = value;
                this.RaisePropertyChanged("ProxyPassword");
            }
        }

        public int ProxyPort
        {
            get { return this._proxyPort; }
            set
            {
                // For example, setting 8080 when the port is already 8080 returns here without
                // notifying; setting 3128 stores it and notifies with the name ProxyPort.
                if (this._proxyPort == value)
                {
                    return;
                }

                this._proxyPort = value;
                this.RaisePropertyChanged("ProxyPort");
            }
        }

        public AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return this._proxyAuthorizationScheme; }
            set
            {
                // The names passed to RaisePropertyChanged are plain strings, so a renamed
                // property must have its string changed too or bindings stop updating.
                if (this._proxyAuthorizationScheme == value)
                {
                    return;
                }

                this._proxyAuthorizationScheme = value;
                this.RaisePropertyChanged("ProxyAuthorizationScheme");
            }
        }
    }
}
