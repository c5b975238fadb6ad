/*
 * Holds the settings for an SSIS connection to a social network API and hands out an authenticated
 * connection object built from them. Ordinary settings travel in the connection string:
 * PropertyPersister builds it from this object, and the ConnectionString setter parses it back
 * into the properties. The API secret, token secret and proxy password have no public getter.
 * SaveToXML writes them as separate sensitive child elements, and LoadFromXML restores them after
 * the connection string has been applied. AcquireConnection creates, configures and authenticates
 * one connection and caches it until ReleaseConnection or a failure clears it.
 */
using System;
using System.Linq;
using System.Web;
using System.Net;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
    /// <summary>
    /// Registers the manager with SSIS under the given connection type. The designer UI is named by
    /// an assembly-qualified type string, so it is loaded from a separate assembly.
    /// </summary>
    [DtsConnection(
        ConnectionType = "SocialOAuthConnectionTF"
        , LocalizationType = typeof(SocialOAuthConnectionManager)
        , ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"
        , DisplayName = "TF Social OAuth Connection Manager"
        , Description = "Connection manager for Task Factory Social Networks"
        , UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.SocialOAuthConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    )]

    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SocialOAuthConnectionManager : ConnectionManagerBase, IDTSComponentPersist
    {
        #region Private Variables

        /// <summary>
        /// Cached connection that every later AcquireConnection call returns; null means the next
        /// call builds and authenticates a new one.
        /// </summary>
        private ISocialConnection _Connection = null;
        /// <summary>
        /// Set only by LoadFromXML; until then parsing errors are swallowed and connection errors
        /// are only rethrown, without any event being fired.
        /// </summary>
        private IDTSInfoEvents _infoEvents = null;
        private int _ProxyPort = 0;
        /// <summary>
        /// These three names serve both as child element names in the saved XML and as keys read
        /// from the connection string. The proxy password is stored under "ProxyProperty".
        /// </summary>
        private const string _ApiSecretName = "ApiSecret";
        private const string _tokenSecretName = "TokenSecret";
        private const string _proxyPropertyName = "ProxyProperty";
        private string _ApiSecret = String.Empty;
        private string _tokenSecret = String.Empty;
        private string _proxyPassword = String.Empty;
        private string _ApiKey = String.Empty;
        private string _token = String.Empty;
        /// <summary>
        /// Both defaults point at Twitter; LoadFromConnectionString also falls back to the same URL
        /// resource.
        /// </summary>
        private string _AuthenticationUrl = Properties.Resources.TwitterUrl;
        private string _Permissions = String.Empty;
        private SocialOAuthConnectionFactory.ConnectionTypeEnum _ConnectionType = SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter;
        private string _ProxyUserName = String.Empty;
        private string _ProxyHost = String.Empty;

        #endregion

        #region Constructor/Destructor

        public SocialOAuthConnectionManager()
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Social network the connection manager connects to
        /// </summary>
        [TaskProperty]
        public SocialOAuthConnectionFactory.ConnectionTypeEnum ConnectionType
        {
            get { return _ConnectionType; }
            set { _ConnectionType = value; }
        }

        [TaskProperty]
        public string ApiKey
        {
            get { return _ApiKey; }
            set { _ApiKey = value; }
        }

        /// <summary>
        /// Write-only: the setter is the only accessor, and the value is read back through
        /// GetApiSecret. TokenSecret and ProxyPassword follow the same pattern.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ApiSecret
        {
            set { _ApiSecret = value; }
        }

        public String GetApiSecret() { return _ApiSecret; }

        [TaskProperty]
        public string Token
        {
            get { return _token; }
            set { _token = value; }
        }

        [PasswordPropertyText(true)]
        public string TokenSecret
        {
            set { _tokenSecret = value; }
        }

        public String GetTokenSecret() { return _tokenSecret; }

        [TaskProperty]
        public string AuthenticationUrl
        {
            get { return _AuthenticationUrl; }
            set { _AuthenticationUrl = value; }
        }

        [TaskProperty]
        public string ProxyHost
        {
            get { return _ProxyHost; }
            set { _ProxyHost = value; }
        }

        [TaskProperty]
        public string ProxyUserName
        {
            get { return _ProxyUserName; }
            set { _ProxyUserName = value; }
        }

        [TaskProperty]
        public string Permissions
        {
            get { return _Permissions; }
            set { _Permissions = value; }
        }

        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        public String GetProxyPassword() { return _proxyPassword; }

        [TaskProperty]
        public int ProxyPort
        {
            get { return _ProxyPort; }
            set { _ProxyPort = value; }
        }

        #endregion

        #region IDTSComponentPersist Members

        /// <summary>
        /// Expects the element SaveToXML writes, named after the runtime type; any other name
        /// throws. That failure, like every other one here, is reported through
        /// infoEvents.FireError instead of reaching the caller.
        /// </summary>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                // Stored first so that errors raised while parsing the connection string below can
                // already be reported.
                _infoEvents = infoEvents;
                string elementName = this.GetType().Name;

                if (node.Name != elementName)
                    throw new Exception(Properties.Resources.ExceptionErrorMessageInvalidElement + elementName);

                string cString = node.GetAttribute(Properties.Resources.LmCsConnectionStringAttributeName, String.Empty);
                if (!String.IsNullOrEmpty(cString))
                {
                    // Goes through the overridden setter, which parses the string into the
                    // properties; a missing or empty attribute leaves the current values in place.
                    this.ConnectionString = cString;
                }

                // Must run after the connection string is applied. Parsing that string also
                // assigns the three secrets, defaulting them to empty, and these child elements
                // then overwrite those values. Elements with other names are ignored.
                foreach (XmlNode cNode in node.ChildNodes)
                {
                    if (cNode.Name == SocialOAuthConnectionManager._ApiSecretName)
                    {
                        this._ApiSecret = cNode.InnerText;
                    }
                    if (cNode.Name == SocialOAuthConnectionManager._tokenSecretName)
                    {
                        this._tokenSecret = cNode.InnerText;
                    }
                    if (cNode.Name == SocialOAuthConnectionManager._proxyPropertyName)
                    {
                        this._proxyPassword = cNode.InnerText;
                    }
                }
            }

            catch (Exception ex)
            {
                infoEvents.FireError(0, Properties.Resources.LmCsConnectionTitle, ex.ToString(), String.Empty, 0);
            }
        }

        /// <summary>
        /// Appends the new element directly to doc, so doc must not already have a root element,
        /// since a second one cannot be appended. The connection string goes into an attribute, and
        /// each secret becomes a child element only when it is non-empty.
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            String elementName = this.GetType().Name;

            //Container for the attributes to be stored
            XmlElement parentElement = doc.CreateElement(String.Empty, elementName, String.Empty);
            doc.AppendChild(parentElement);

            XmlAttribute attr = doc.CreateAttribute(Properties.Resources.LmCsConnectionStringAttributeName);
            attr.Value = this.ConnectionString;
            parentElement.Attributes.Append(attr);

            if (!String.IsNullOrEmpty(_ApiSecret))
            {
                parentElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, SocialOAuthConnectionManager._ApiSecretName, _ApiSecret));
            }
            if (!String.IsNullOrEmpty(_tokenSecret))
            {
                parentElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, SocialOAuthConnectionManager._tokenSecretName, _tokenSecret));
            }
            if (!String.IsNullOrEmpty(_proxyPassword))
            {
                parentElement.AppendChild(PropertyPersister.CreateSensitiveElement(doc, SocialOAuthConnectionManager._proxyPropertyName, _proxyPassword));
            }
        }

        /// <summary>
        /// Dropping the cache forces the next AcquireConnection to create and authenticate a fresh
        /// connection.
        /// </summary>
        public override void ReleaseConnection(Object connection)
        {
            // Release the connection
            _Connection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// Rethrows when creation or authentication fails, after clearing the cached connection,
        /// so the caller sees the error.
        /// </summary>
        public override Object AcquireConnection(Object txn)
        {
            try
            {
                // A cached connection is returned as is, without authenticating again, whatever
                // txn is passed.
                if (_Connection != null)
                {
                    return _Connection;
                }

                _Connection = SocialOAuthConnectionFactory.GetConnection(this.ConnectionType);
                // A proxy is set only when a host is given. Its credentials are built from the
                // user name and password even when those are empty.
                if (!String.IsNullOrEmpty(this.ProxyHost))
                {
                    WebProxy ProxyString = new WebProxy(this.ProxyHost, this.ProxyPort)
                    {
                        Credentials = new NetworkCredential(this.ProxyUserName, this.GetProxyPassword())
                    };
                    _Connection.Proxy = ProxyString;
                }
                // Overrides any URI the new connection already holds, such as the Twitter default
                // that TwitterConnection sets in its constructor.
                _Connection.AuthenticationUri = this.AuthenticationUrl;
                // The response is not used; a failed Authenticate clears _Connection in the
                // catch, so the next call creates and authenticates a new connection.
                string responseToken = _Connection.Authenticate(ApiKey, GetApiSecret(), Token, GetTokenSecret());

                return _Connection;

            }
            catch (Exception connectionException)
            {
                _Connection = null;
                // Before LoadFromXML has run there is no event sink, so the failure is only
                // rethrown.
                if (_infoEvents == null)
                {
                    throw;
                }

                // The failure is reported as information, not as an error, and then rethrown with
                // its original stack trace.
                bool cancel = false;
                _infoEvents.FireInformation(0, Properties.Resources.LmCsConnectionTitle, connectionException.ToString(), String.Empty, 0, ref cancel);
                throw;
            }
        }

        /// <summary>
        /// Overriding connectionstring to parse and fill in data, if applicable
        /// </summary>
        public override string ConnectionString
        {
            // Rebuilt from the current properties on every read, not taken from the string last
            // assigned.
            get { return PropertyPersister.PersistObjectToConnectionString(this).ToString(); }
            set
            {
                // The raw value is kept on the base class before it is parsed into the properties.
                base.ConnectionString = value;
                LoadFromConnectionString(value);
            }
        }

        /// <summary>
        /// Attempts to fill connection properties based on given string
        /// </summary>
        /// <param name="lmConnectionString"></param>
        private void LoadFromConnectionString(string lmConnectionString)
        {
            try
            {
                // An empty or null string returns early and keeps every current value.
                if (String.IsNullOrEmpty(lmConnectionString)) return;
                // Each read passes a default: 1 for ConnectionType (cast to the enum), the Twitter
                // URL for AuthenticationUrl, "0" for the port and empty text for the rest.
                ConnectionType = (SocialOAuthConnectionFactory.ConnectionTypeEnum)PropertyPersister.GetValueFromConnectionString<int>(lmConnectionString, "ConnectionType", 1);
                ApiKey = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "ApiKey", string.Empty);
                ApiSecret = PropertyPersister.GetValueFromConnectionString(lmConnectionString, _ApiSecretName, string.Empty);
                Token = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "Token", string.Empty);
                TokenSecret = PropertyPersister.GetValueFromConnectionString(lmConnectionString, _tokenSecretName, string.Empty);
                AuthenticationUrl = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "AuthenticationUrl", Properties.Resources.TwitterUrl);
                ProxyHost = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "ProxyHost", string.Empty);
                // The port comes back as text and is converted here. A non-integer throws
                // FormatException and an out-of-range value throws OverflowException. Because the
                // catch swallows both, properties assigned above keep their new values while those
                // below keep their old ones.
                ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(lmConnectionString, "ProxyPort", "0"));
                ProxyUserName = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "ProxyUserName", string.Empty);
                ProxyPassword = PropertyPersister.GetValueFromConnectionString(lmConnectionString, _proxyPropertyName, string.Empty);
                Permissions = PropertyPersister.GetValueFromConnectionString(lmConnectionString, "Permissions", string.Empty);

            }
            catch (Exception ex)
            {
                // Errors become information events and are never rethrown, so a bad string leaves
                // the manager partly loaded without the ConnectionString setter failing.
                if (_infoEvents != null)
                {
                    bool cancel = false;
                    this._infoEvents.FireInformation(0, "LoadFromConnectionString", ex.ToString(), String.Empty, 0, ref cancel);
                }
            }
        }
        #endregion
    }
}
