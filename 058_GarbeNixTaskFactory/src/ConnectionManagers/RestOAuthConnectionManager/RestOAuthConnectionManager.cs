/*
 * Provides an SSIS connection manager that holds OAuth 1 credentials, proxy settings, custom
 * headers and a configuration file path, and turns them into a REST connection object. Settings
 * arrive through the ConnectionString setter, which parses them into the properties, or through
 * LoadFromXML, which applies the connection string first and then overwrites the three secrets
 * from child elements. SaveToXML writes the same shape back: one element named after the class,
 * with ConnectionString and Headers attributes and a child element for each non-empty secret.
 * AcquireConnection builds a connection from the current properties and caches it until
 * ReleaseConnection clears it.
 */
using System;
using System.ComponentModel;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System.Collections.Generic;
using System.Net;
using System.Linq;
using System.IO;
using GarbeNix.Common.Wrappers;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager
{
    [DtsConnection(
        ConnectionType = "RestOAuthConnectionManagerTF",
        DisplayName = "TF Rest OAuth Connection Manager",
        Description = "Connection manager for Task Factory Components Using OAuth Authentication",
        UITypeName = "GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.RestOAuthConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(RestOAuthConnectionManager),
        ConnectionContact = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RestOAuthConnectionManager : ConnectionManagerBase, IDTSComponentPersist, IConfigurationEndpoints
    {
        /// <summary>
        /// Connection built by AcquireConnection and reused by later calls; ReleaseConnection
        /// resets it to null.
        /// </summary>
        private RestOAuthConnection _restConnection;
        private const string ApiSecretPropertyName = "ApiSecret";
        private OAuth1RestConnection.SignatureTypes _SignatureTypes;
        /// <summary>
        /// The secret-holding string fields start empty rather than null, so SaveToXML's
        /// IsNullOrEmpty checks skip them until a value is assigned.
        /// </summary>
        private string _token = String.Empty;
        private string _tokenSecret = String.Empty;
        private string _apiSecret = String.Empty;
        private string _proxyPassword = String.Empty;
        private string _proxyUsername = String.Empty;
        private string _proxyHost = String.Empty;
        private int _proxyPort = 0;
        private GarbeNix.Common.Wrappers.AuthorizationScheme _proxyAuthorizationScheme;
        private string _realm;
        private const string TokenSecretPropertyName = "TokenSecret";
        private string _verifier;
        /// <summary>
        /// Assigned only in LoadFromXML; until then, the error handlers in AcquireConnection and
        /// SetPropertiesFromConnectionString have nowhere to report and stay silent.
        /// </summary>
        private IDTSInfoEvents _infoEvents;
        private const string ProxyPasswordPropertyName = "ProxyProperty";
        private string _apiKey = String.Empty;
        /// <summary>
        /// Starts as an empty list, so SaveToXML serializes an empty list rather than null when no
        /// headers were ever set.
        /// </summary>
        private List<Header> _headers = new List<Header>();
        private string _configurationFilePath;

        public List<Header> Headers
        {
            get { return _headers; }
            set { _headers = value; }
        }

        [TaskProperty]
        public string ApiKey
        {
            get { return _apiKey; }
            set { _apiKey = value; }
        }

        [TaskProperty]
        public string Realm
        {
            get { return _realm; }
            set { _realm = value; }
        }

        [TaskProperty]
        public OAuth1RestConnection.SignatureTypes SignatureType
        {
            get { return _SignatureTypes; }
            set
            {
                if (_SignatureTypes == value) return;
                _SignatureTypes = value;
            }
        }

        /// <summary>
        /// Write-only property: the value is read back through GetApiSecret, as AcquireConnection
        /// and SaveToXML do. TokenSecret and ProxyPassword follow the same pattern.
        /// </summary>
        [PasswordPropertyText(true)]
        public string ApiSecret
        {
            set { _apiSecret = value; }
        }
        public string GetApiSecret()
        {
            return _apiSecret;
        }

        [TaskProperty]
        public string Token
        {
            get { return _token; }
            set { _token = value; }
        }

        [TaskProperty]
        public string Verifier
        {
            get { return _verifier; }
            set { _verifier = value; }
        }

        [PasswordPropertyText(true)]
        public string TokenSecret
        {
            set { _tokenSecret = value; }
        }

        public string GetTokenSecret()
        {
            return _tokenSecret;
        }

        [TaskProperty]
        public string ProxyHost
        {
            get { return _proxyHost; }
            set { _proxyHost = value; }
        }

        [TaskProperty]
        public string ProxyUserName
        {
            get { return _proxyUsername; }
            set { _proxyUsername = value; }
        }

        [PasswordPropertyText(true)]
        public string ProxyPassword
        {
            set { _proxyPassword = value; }
        }

        public string GetProxyPassword()
        {
            return _proxyPassword;
        }

        [TaskProperty]
        public int ProxyPort
        {
            get { return _proxyPort; }
            set { _proxyPort = value; }
        }

        [TaskProperty]
        public AuthorizationScheme ProxyAuthorizationScheme
        {
            get { return _proxyAuthorizationScheme; }
            set { _proxyAuthorizationScheme = value; }
        }

        [TaskProperty]
        public string ConfigurationFilePath
        {
            get { return _configurationFilePath; }
            set { _configurationFilePath = value; }
        }

        /// <summary>
        /// Restores settings from a package element and records infoEvents for later error
        /// reporting. Any failure, including an element whose name does not match the class name,
        /// is caught and raised as an error event instead of being thrown to the caller.
        /// </summary>
        public void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            try
            {
                _infoEvents = infoEvents;
                string nodeName = this.GetType().Name;
                if (node.Name != nodeName)
                {
                    throw new Exception("The XmlElement does not contain the settings for " + nodeName);
                }

                // Assigning ConnectionString runs SetPropertiesFromConnectionString, which also
                // sets the three secrets. The child-element loop below runs afterwards, so a
                // stored secret element wins over the connection-string value, while a missing
                // element leaves the connection-string value in place.
                string connectionString = node.GetAttribute("ConnectionString", "");
                if (!String.IsNullOrEmpty(connectionString))
                {
                    ConnectionString = connectionString;
                }

                // The Headers attribute is optional; when it is absent, the existing list is kept.
                var connectionHeaders = node.Attributes.GetNamedItem("Headers");
                if (connectionHeaders != null)
                {
                    Headers = ListToXmlSerializer.DeserializeListObject<Header>(connectionHeaders.Value);
                }

                foreach (XmlNode cNode in node.ChildNodes)
                {
                    if (cNode.Name == ApiSecretPropertyName)
                    {
                        _apiSecret = cNode.InnerText;
                    }
                    if (cNode.Name == TokenSecretPropertyName)
                    {
                        _tokenSecret = cNode.InnerText;
                    }
                    if (cNode.Name == ProxyPasswordPropertyName)
                    {
                        _proxyPassword = cNode.InnerText;
                    }
                }
            }
            catch (Exception ex)
            {
                infoEvents.FireError(0, "RestXmlSource", ex.ToString(), "", 0);
            }

        }

        /// <summary>
        /// Appends the element directly to doc as a child, using the class name as the element name
        /// that LoadFromXML later checks.
        /// </summary>
        public void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            string nodeName = GetType().Name;
            XmlElement mainNode = doc.CreateElement(string.Empty, nodeName, string.Empty);

            doc.AppendChild(mainNode);

            XmlAttribute connectionInfo = doc.CreateAttribute("ConnectionString");
            connectionInfo.Value = ConnectionString;
            mainNode.Attributes.Append(connectionInfo);

            XmlAttribute headersInfo = doc.CreateAttribute("Headers");
            headersInfo.Value = ListToXmlSerializer.SerializeListObject(Headers);
            mainNode.Attributes.Append(headersInfo);

            // A secret is written only when it is non-empty, so an empty secret produces no child
            // element, and loading then falls back to whatever the connection string holds.
            if (!String.IsNullOrEmpty(_apiSecret))
            {
                mainNode.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ApiSecretPropertyName, _apiSecret));
            }
            if (!String.IsNullOrEmpty(_tokenSecret))
            {
                mainNode.AppendChild(PropertyPersister.CreateSensitiveElement(doc, TokenSecretPropertyName, _tokenSecret));
            }
            if (!String.IsNullOrEmpty(_proxyPassword))
            {
                mainNode.AppendChild(PropertyPersister.CreateSensitiveElement(doc, ProxyPasswordPropertyName, _proxyPassword));
            }
        }

        /// <summary>
        /// Dropping the cached connection forces the next AcquireConnection to build a fresh one
        /// from the current properties.
        /// </summary>
        public override void ReleaseConnection(object connection)
        {
            _restConnection = null;
            base.ReleaseConnection(connection);
        }

        /// <summary>
        /// Returns the cached connection only when it exists, exposes
        /// IRestReturnsAuthenticationResults, and already has non-null AuthenticationResults. In
        /// every other case a new connection replaces the cache, so property changes made before
        /// authentication succeeds are picked up on the next call.
        /// </summary>
        public override object AcquireConnection(object txn)
        {
            try
            {
                IRestReturnsAuthenticationResults authenticator = _restConnection as IRestReturnsAuthenticationResults;
                if (_restConnection != null)
                {
                    if (authenticator != null && authenticator.AuthenticationResults != null)
                    {
                        return _restConnection;
                    }
                }

                _restConnection = new GarbeNix.TaskFactory.ConnectionManagers.RestConnection.RestOAuthConnection();
                // Copies each header into a new Header in a new list, so later edits to this
                // manager's list or its items leave the connection unchanged; a null Headers list
                // gives the connection null headers.
                _restConnection.Headers = Headers?.Select(n => new Header(n.Name, n.Value))?.ToList();
                //configure our proxy if the host is not empty
                if (!String.IsNullOrEmpty(ProxyHost))
                {
                    _restConnection.ProxyAuthenticationScheme = ProxyAuthorizationScheme;
                    // An empty ProxyHost skips the proxy entirely; otherwise a ProxyPort of 0 is
                    // passed to WebProxy as given, and the credentials use the stored user name
                    // and the password from GetProxyPassword.
                    WebProxy proxy = new WebProxy(ProxyHost, ProxyPort);
                    proxy.Credentials = new NetworkCredential(ProxyUserName, GetProxyPassword());
                    _restConnection.Proxy = proxy;
                }

                _restConnection.Realm = Realm;
                _restConnection.Verifier = Verifier;
                // Realm and Verifier are assigned before SetCredentials, which receives the key,
                // both secrets, the token and the signature type.
                _restConnection.SetCredentials(ApiKey, GetApiSecret(), Token, GetTokenSecret(), SignatureType);


                return _restConnection;
            }
            catch (Exception ex)
            {
                // Failures are reported only as an information event, not an error, and the method
                // returns null. Callers must therefore handle a null connection.
                if (_infoEvents == null) return null;
                bool fireAgain = false;
                _infoEvents.FireInformation(0, "REST Connection", ex.Message, "", 0, ref fireAgain);
            }

            return null;
        }

        /// <summary>
        /// The getter builds the string from the object's current properties on each read instead
        /// of returning the stored base value, so property edits show up immediately.
        /// </summary>
        public override string ConnectionString
        {
            get
            {
                return PropertyPersister.PersistObjectToConnectionString(this).ToString();
            }
            set
            {
                base.ConnectionString = value;
                SetPropertiesFromConnectionString(value);
            }
        }

        /// <summary>
        /// An empty or null string changes nothing. Otherwise every listed key is read, and a
        /// missing key resets its property to the default, for example "" for Realm or 0 for
        /// ProxyPort. A string holding only ApiKey therefore clears the token, proxy settings and
        /// ConfigurationFilePath.
        /// </summary>
        private void SetPropertiesFromConnectionString(string connectionString)
        {
            try
            {
                if (!String.IsNullOrEmpty(connectionString))
                {
                    ApiKey = PropertyPersister.GetValueFromConnectionString(connectionString, "ApiKey", "");
                    ApiSecret = PropertyPersister.GetValueFromConnectionString(connectionString, "ApiSecret", "");
                    Token = PropertyPersister.GetValueFromConnectionString(connectionString, "Token", "");
                    TokenSecret = PropertyPersister.GetValueFromConnectionString(connectionString, "TokenSecret", "");
                    ProxyHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyHost", "");
                    Realm = PropertyPersister.GetValueFromConnectionString(connectionString, "Realm", "");
                    Verifier = PropertyPersister.GetValueFromConnectionString(connectionString, "Verifier", "");
                    // The stored integer is cast to the enum, so with no SignatureType key the
                    // value becomes the member equal to 0.
                    this.SignatureType = (OAuth1RestConnection.SignatureTypes)(Convert.ToInt32(PropertyPersister.GetValueFromConnectionString<int>(connectionString, "SignatureType", 0)));
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString<int>(connectionString, "ProxyPort", 0));
                    ProxyUserName = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyUserName", "");
                    this.ProxyAuthorizationScheme = (GarbeNix.Common.Wrappers.AuthorizationScheme)PropertyPersister.GetValueFromConnectionString<int>(connectionString, "ProxyAuthorizationScheme", 0);
                    // Reads the proxy password under the key "ProxyProperty", the same name used
                    // for its XML child element.
                    ProxyPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyProperty", "");
                    ConfigurationFilePath = PropertyPersister.GetValueFromConnectionString(connectionString, "ConfigurationFilePath", "");
                }
            }
            catch (Exception ex)
            {
                if (_infoEvents != null)
                {
                    bool fireAgain = false;
                    _infoEvents.FireInformation(0, "Parse ConnectionString", ex.ToString(), "", 0, ref fireAgain);
                }
            }
        }

        /// <summary>
        /// Returns an empty list when no configuration file path is set or the file does not exist.
        /// Otherwise it loads the file with the OAuth1 configuration loader and returns its
        /// EndPoints directly.
        /// </summary>
        public IList<IRestApiEndPoint> GetEndpoints()
        {
            List<IRestApiEndPoint> ret = new List<IRestApiEndPoint>();
            if (string.IsNullOrEmpty(ConfigurationFilePath))
                return ret;
            if (!File.Exists(ConfigurationFilePath))
                return ret;
            var loader = RestConnectionConfigurationLoaderFactory.GetLoader(RestConnectionType.OAuth1);
            return loader.LoadConfiguration(ConfigurationFilePath).EndPoints;
        }
    }
}
